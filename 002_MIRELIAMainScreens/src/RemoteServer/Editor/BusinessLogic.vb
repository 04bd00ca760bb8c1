' Holds the logic behind a dialog that creates or edits one remote server record, reached through
' a shared Configuration object that exposes the fields, data binder, dialog form and abort state.
' Each field-change handler marks the data binder dirty and then calls
' Main_RefreshControlPermissions, which uses Main_IsValid to decide whether Save is enabled.
' RefreshState decides from RemoteServerID whether the record is new or being edited, and locks
' two key fields when editing. Saving runs Main_PreSave and then Main_Save, then closes, reloads
' or resets the dialog. Most handlers send exceptions to SetAbortAndClose and check the abort flag
' in Finally.
Imports CloudStreet.WinForms.Extensions
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Extensions
Imports MIRELIA.Common.Settings

Imports SA = MIRELIA.Common.Settings.ApplicationHelper
Imports CSMsgBox = CloudStreet.WinForms.Classes.MsgBox
Imports CSVersion = CloudStreet.Common.Versioning

Imports MIRELIA.Main.Screens.My.Resources

Namespace RemoteServer.Editor
''' <summary>
''' Keeps no field values of its own: every read and write goes through the Configuration passed to
''' the constructor, so the fields and the data binder must exist before any handler runs.
''' </summary>
Public Class BusinessLogic

    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Shared by every member and never replaced after construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Form State"

    ''' <summary>
    ''' Stays Nothing until RefreshState has run at least once, because only RefreshState assigns
    ''' _currentState.
    ''' </summary>
    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property
    Private _currentState As State

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Each matched key ends the method, so one key press triggers at most one action. F11 and F12
    ''' only highlight a button. Alt+C and Alt+S select the button and call its click handler
    ''' directly, passing Nothing for sender and e.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)

        Try

            With _cfg

                ' F7 and F8 both call SelectNextControl from the active control, with False and
                ' True as the second argument respectively.
                If e.KeyCode = Keys.F7 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False) : Exit Sub
                If e.KeyCode = Keys.F8 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True) : Exit Sub

                If e.KeyCode = Keys.F12 Then _cfg.Fields.MainSaveButton.Highlight() : Exit Sub
                ' On this single line the Select, the click call and Exit Sub all belong to the
                ' inner If, so nothing runs while Save is not Enabled. MainSaveButton_Click also
                ' checks the permission again itself.
                If e.Alt And e.KeyCode = Keys.S Then If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then _cfg.Fields.MainSaveButton.Select() : _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing) : Exit Sub


                If e.KeyCode = Keys.F11 Then _cfg.Fields.MainCancelButton.Highlight() : Exit Sub
                If e.Alt And e.KeyCode = Keys.C Then If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then _cfg.Fields.MainCancelButton.Select() : _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing) : Exit Sub

            End With

        Catch f As ScreenDataException

            ' A ScreenDataException passes its own error type and user message. Any other
            ' exception is reported as ScreenUnhandledException.
            _cfg.SetAbortAndClose(CInt(f.ErrorType), f.Message, Nothing, f.ParameterText, f.UserErrorMessage)

        Catch ex As Exception

            ' Any exception that is not a ScreenDataException is reported with no message of its
            ' own and the exception object attached.
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            ' The Finally block also runs on success, so an abort flag that other code set earlier
            ' is acted on here as well.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' All the text, toggle and selection handlers below follow this pattern. IsDirty must be set
    ''' before the refresh, because Main_RefreshControlPermissions reads IsDirty to decide whether
    ''' Save is enabled and how Cancel is captioned.
    ''' </summary>
    Public Sub AdminNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub DisplayNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub EmailSignatureTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the text handlers, triggered by the check box state changing instead of its
    ''' text.
    ''' </summary>
    Public Sub IsSecureCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub LoginPasswordTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub PortTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub RootFolderTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub ServerNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    ''' <summary>
    ''' Changing the server type also feeds Main_IsValid, which requires a selected value.
    ''' </summary>
    Public Sub ServerTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub UNCFolderTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

    Public Sub UserNameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            With _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region "Form Validation"

    ''' <summary>
    ''' Save becomes Enabled only when the binder is dirty and Main_IsValid passes. For example,
    ''' dirty with AdminNameTextBox.Value Nothing gives Disabled, and clean with all fields filled
    ''' also gives Disabled. Cancel is always left Enabled.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType = Nothing, Optional ByVal gridName As String = Nothing)

        With _cfg.Fields

            ' A Static local in an instance method is kept per instance across calls and starts as
            ' False. It records the last dirty value seen, so the block at the next If runs only
            ' when that value changes.
            Static dirty As Boolean
            Dim declareClean As PermissionType
            Dim declareDirty As PermissionType

            Dim currentDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim newValid As Boolean = True

            ' Validation runs on every call, whether or not the dirty value changed.
            If Not Main_IsValid() Then newValid = False

            If Not (currentDirty = dirty) Then

                dirty = currentDirty

                If currentDirty Then
                    declareClean = PermissionType.ReadOnly
                    declareDirty = PermissionType.Disabled
                Else
                    declareClean = PermissionType.Enabled
                    declareDirty = PermissionType.Enabled
                End If

            End If

            ' Single-line If/Else, so exactly one of the two assignments runs.
            If currentDirty AndAlso newValid Then .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

            'New requirement: Cancel to be always visible and enabled

            If Not currentDirty Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"
            ' Set on every refresh, so Cancel stays usable even while the entered data is invalid.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

        End With

    End Sub

    ''' <summary>
    ''' Returns False at the first required value that is missing. Only AdminName, Port, ServerName,
    ''' UserName and a selected ServerTypeID are checked, and only against Nothing. The folder,
    ''' display name, signature, password and secure fields never block Save here.
    ''' </summary>
    Public Function Main_IsValid() As Boolean

        With _cfg.Fields

            If .AdminNameTextBox.Value Is Nothing Then Return False
            If .PortTextBox.Value Is Nothing Then Return False
            If .ServerNameTextBox.Value Is Nothing Then Return False
            ' SelectedValue is read as a nullable value, so an empty selection fails through
            ' HasValue and not through a Nothing check.
            If Not .ServerTypeIDComboBox.SelectedValue.HasValue Then Return False
            If .UserNameTextBox.Value Is Nothing Then Return False
        End With

        Return True

    End Function

#End Region

#Region "Form Data Refresh"

    ''' <summary>
    ''' The two flags passed to State are always opposites. With no RemoteServerID the first is True
    ''' and the second False, and once an ID exists the reverse holds.
    ''' </summary>
    Protected Function GetState() As State

        With _cfg.Fields

            Dim state As New State(Not .RemoteServerID.HasValue, .RemoteServerID.HasValue)

            Return state

        End With

    End Function

    ''' <summary>
    ''' Steps run in a fixed order: reset each permission, set the state permission when editing,
    ''' then apply. Applying before setting would leave the old permission showing.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                _currentState = GetState()

                ' Reset before applying, so a ReadOnly state left from an earlier edit does not
                ' carry over when the dialog is reset to a new record.
                .MainSaveButton.ControlPermissions.ResetState()
                .AdminNameTextBox.ControlPermissions.ResetState()
                .ServerTypeIDComboBox.ControlPermissions.ResetState()

                ' While the state reports Edit, the admin name and server type are ReadOnly, so
                ' those two values cannot change on an existing record. For a new record they keep
                ' their reset permission.
                If _currentState.Edit Then .AdminNameTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                If _currentState.Edit Then .ServerTypeIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

                .AdminNameTextBox.ControlPermissions.ApplyPermissionType()
                .ServerTypeIDComboBox.ControlPermissions.ApplyPermissionType()

                ' Save gets no state override here. Its enabled state comes from the modal
                ' permission that Main_RefreshControlPermissions sets.
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With

        Catch ex As ScreenDataException

            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

        Catch ex As Exception

            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)

        Finally

            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

        End Try

    End Sub

#End Region

#Region "Modal Functions"

    ''' <summary>
    ''' The permission guard also protects calls made from Alt+S in KeyDown. After a successful save
    ''' the dialog either closes with OK, reloads the same record, or resets. Unlike the field
    ''' handlers, this method has no Try/Catch of its own.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim ret As Boolean = True
        Dim allowSave As Boolean = True
        Dim forceClose As Boolean = False

        With _cfg.Fields

            'Is the Save button disabled?
            If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Exit Sub

            'Is everything ok, and are we allowed to save? - exists within a critical database transaction?
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            ' If Main_Save returns False, none of the close, reload or reset branches below run,
            ' so the dialog stays open with the entered values.
            ret = _cfg.DataBinder.Main_Save()
            If ret Then forceClose = True

            If ret And allowSave Then

                ' Setting DialogResult on the dialog form is what returns OK to whoever opened it.
                If _cfg.IsCloseOnSave Then

                    _cfg.DialogForm.DialogResult = DialogResult.OK

                ElseIf Not _cfg.IsResetOnSave Then

                    ' Clears IsInitialised and then calls Refresh, the same sequence the reset
                    ' branch below uses.
                    _cfg.IsInitialised = False
                    ' Copies the current RemoteServerID into the spawn parameters so the following
                    ' Refresh is given that record's ID.
                    _cfg.SpawnParameters.RemoteServerID = .RemoteServerID
                    _cfg.Refresh()

                End If

            End If

            ' This check does not depend on the IsCloseOnSave branch above, so it also runs when
            ' IsCloseOnSave is set. It does not copy RemoteServerID into SpawnParameters first.
            If ret And allowSave AndAlso _cfg.IsResetOnSave Then

                _cfg.IsInitialised = False
                _cfg.Refresh()

            End If

        End With

    End Sub

    '*!* When canceling - if cancel is pressed -> drop out.
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        With _cfg.Fields

            ' Sets the Cancel result straight away, without checking IsDirty and without any
            ' prompt. This path is reached from the button and from Alt+C in KeyDown.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel

        End With

    End Sub

#End Region

End Class
End Namespace
