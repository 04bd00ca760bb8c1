' Screen logic for the supplier contact log editor: it reacts to control events, keeps the Save,
' Cancel, Delete and Complete buttons' permissions in line with the data binder's dirty flag and
' field validity, and drives save, cancel and delete through the shared configuration object. Edit
' handlers mark the binder dirty and then call Main_RefreshControlPermissions. RefreshState
' derives an add-or-edit State from ContactLogID and reapplies the state permissions. Most
' handlers wrap their work in the same pattern: a ScreenDataException or any other exception
' becomes SetAbortAndClose, and the Finally block calls MainForm.ScreenCriticalError with a resume
' id naming the handler whenever the abort flag is set.
#Region "Imports"

Option Explicit On

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Settings
Imports MIRELIA.Common.Structures

#End Region

Namespace ContactLog_Supplier.Editor
''' <summary>
''' Holds no screen data of its own: every control is reached through _cfg.Fields, and persistence
''' goes through _cfg.DataBinder.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Set once in the constructor and shared with the rest of the screen; it carries fields, data
    ''' binder, dialog form, refresh flags and abort state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Stays Nothing until RefreshState runs, so CurrentState can return Nothing before the first
    ''' refresh.
    ''' </summary>
    Private _currentState As State

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

#Region " Events "

    ''' <summary>
    ''' Calls the completion action on _cfg.BusinessLogic rather than on Me. There is no Try block
    ''' here, so any exception goes back to the caller instead of through SetAbortAndClose.
    ''' </summary>
    Public Sub Main_CompleteContactLogButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.BusinessLogic.Main_CompleteContactLogButton_Action(sender, e)
        End With
    End Sub

    ''' <summary>
    ''' Keys are tested in order: F7 moves focus backward and F8 forward from the active control,
    ''' F12 and F11 only highlight Save and Cancel, and Alt+S or Alt+C press Save or Cancel. In VB
    ''' "=" binds tighter than "And", so each Alt test is e.Alt And (e.KeyCode = key).
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S does nothing unless Save is currently enabled. MainSaveButton_Click
                    ' also checks this permission, and it does not read the Nothing sender and
                    ' arguments passed to it.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    ' Alt+C is gated the same way. CancelButton_Click then closes the dialog with
                    ' Cancel without checking for unsaved changes.
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch ex As ScreenDataException
            ' ScreenDataException carries its own error type and user message. Any other exception
            ' is reported as ScreenUnhandledException.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                ' The resume id names this handler, so the critical-error report shows which event
                ' aborted the screen.
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="KeyDown")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' A supplier change invalidates the chosen contact, so the selection is cleared first. With a
    ''' supplier, the contact list is reloaded for that supplier and the supplier name is looked up.
    ''' With no supplier, the contact combo becomes read-only and the name is cleared.
    ''' </summary>
    Public Sub SupplierID_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                .ContactIDComboBox.SelectedValue = Nothing
                If .SupplierID IsNot Nothing Then
                    .ContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    ' The list is kept in SCREENDATA. isSuppressPrimaryKeyIn is True only while
                    ' the record is new (ContactLogID is Nothing).
                    SCREENDATA.ContactIDComboBox_CACHEITEM = APSV.DataLayer.Contact_SimpleList.Get(isSuppressPrimaryKeyIn:=.ContactLogID Is Nothing, supplierIDIn:=.SupplierID)
                    ' An unsuccessful result is turned into a ScreenDataException, which the first
                    ' Catch below passes to SetAbortAndClose with its own error type and user
                    ' message.
                    If Not SCREENDATA.ContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ContactIDComboBox_CACHEITEM)
                    ' Event suppression is switched on only for the Initialize call and switched
                    ' off right after it.
                    WFSV.IsSuppressEvents = True
                    .ContactIDComboBox.Initialize(SCREENDATA.ContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    .ContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If
                If .SupplierID IsNot Nothing Then
                    ' The name is read with GetSingleValue on the SUPPLIERNAME field. Unlike the
                    ' contact list, no Success check is made on this result.
                    .SupplierNameTextBox.Value = APSV.DataLayer.Supplier.Get(.SupplierID).GetSingleValue(Of String)(MIRELIA.Common.DAL.Silos.Supplier.Fields.SUPPLIERNAME)
                Else
                    .SupplierNameTextBox.Value = Nothing
                End If

            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="SupplierID_TextChanged")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each edit handler from here down to ContactIDComboBox has the same body: flag unsaved
    ''' changes, then recompute button permissions so Save, Cancel and Complete reflect the edit
    ''' straight away.
    ''' </summary>
    Public Sub ActionByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="ActionByUIDComboBox_SelectedValueChanged")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only marks the record dirty. Filling in the ActionBy and priority defaults happens in
    ''' ActionDateDatePicker_Validated, when the picker is left.
    ''' </summary>
    Public Sub ActionDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="ActionDateDatePicker_ValueChanged")
            End If
        End Try
    End Sub

    Public Sub ActionPriorityIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="ActionPriorityIDComboBox_SelectedValueChanged")
            End If
        End Try
    End Sub

    Public Sub CompletedByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="CompletedByUIDComboBox_SelectedValueChanged")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only marks the record dirty. The CompletedBy default is filled in from the Validated
    ''' handler.
    ''' </summary>
    Public Sub CompletedDateTimeDateTimePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="CompletedDateTimeDateTimePicker_ValueChanged")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Editing Notes can also change validity, because Main_IsValid requires Notes, so Save may
    ''' switch on or off here.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="NotesTextBox_TextChanged")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Subject is the other field Main_IsValid requires, so this edit can also switch Save on or
    ''' off.
    ''' </summary>
    Public Sub SubjectTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="SubjectTextBox_TextChanged")
            End If
        End Try
    End Sub

    Public Sub ContactIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.None)
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="ContactIDComboBox_SelectedValueChanged")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Runs the action only when the picker text changed since the last reset. ResetPrevText then
    ''' clears that mark, so leaving the control again without an edit does not apply the defaults a
    ''' second time.
    ''' </summary>
    Public Sub ActionDateDatePicker_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .ActionDateDatePicker.HasTextChanged Then
                    ' Routed through _cfg.BusinessLogic, like the Complete button click.
                    _cfg.BusinessLogic.ActionDateDatePicker_ValueChanged_Action()
                    .ActionDateDatePicker.ResetPrevText()
                End If
            End With
        Catch ssex As ScreenDataException
            _cfg.SetAbortAndClose(ssex.ErrorType, ssex.Message, , ssex.ParameterText, ssex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="ActionDateDatePicker_Validated")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same change-then-reset pattern as the action date, but it defaults only CompletedBy.
    ''' </summary>
    Public Sub CompletedDateTimeDateTimePicker_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .CompletedDateTimeDateTimePicker.HasTextChanged Then
                    _cfg.BusinessLogic.CompletedDateTimeDateTimePicker_ValueChanged_Action()
                    .CompletedDateTimeDateTimePicker.ResetPrevText()
                End If
            End With
        Catch ssex As ScreenDataException
            _cfg.SetAbortAndClose(ssex.ErrorType, ssex.Message, , ssex.ParameterText, ssex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="CompletedDateTimeDateTimePicker_Validated")
            End If
        End Try
    End Sub

#End Region

#Region " Readonly Routines "

    ''' <summary>
    ''' Recomputes the modal permissions of all four main buttons from the binder's dirty flag, the
    ''' field validity and whether a ContactLogID exists.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

        With _cfg.Fields

            ' In VB a Static local in an instance method keeps its value per instance between
            ' calls. It starts False, so the Complete button is only touched when the dirty flag
            ' actually flips.
            Static lastIsDirtyStatus As Boolean
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim isValid As Boolean = True

            If Not Main_IsValid() Then
                isValid = False
            End If

            ' Example: on a clean screen the first edit sets isDirty True, which differs from the
            ' stored False, so Complete gets Disabled. If a later call sees isDirty False again,
            ' Complete goes back to Enabled. Calls with no change leave Complete alone.
            If isDirty <> lastIsDirtyStatus Then

                lastIsDirtyStatus = isDirty

                Dim controlPermissionType As PermissionType
                Dim saveButtonPermissionType As PermissionType

                If isDirty Then
                    controlPermissionType = PermissionType.ReadOnly
                    saveButtonPermissionType = PermissionType.Disabled
                Else
                    controlPermissionType = PermissionType.Enabled
                    saveButtonPermissionType = PermissionType.Enabled
                End If

                .Main_CompleteContactLogButton.ControlPermissions.ModalPermissionType = saveButtonPermissionType

            End If

            ' Save needs both conditions. Example: dirty with Subject filled but Notes Nothing
            ' gives isValid False, so Save is Disabled.
            If isDirty AndAlso isValid Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' When dirty, the caption becomes "&Cancel", where the ampersand makes C the WinForms
            ' mnemonic. When clean, ResetCaption restores the button's own caption. Cancel stays
            ' enabled either way.
            If Not isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            ' Delete is offered only for a record that already exists, meaning one with a
            ' ContactLogID.
            If .ContactLogID IsNot Nothing Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If


        End With

    End Sub

    ''' <summary>
    ''' Valid only when both Notes and Subject have a non-Nothing value; Notes is checked first. No
    ''' other field is checked.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If .NotesTextBox.Value Is Nothing Then
                Return False
            ElseIf .SubjectTextBox.Value Is Nothing Then
                Return False
            End If
        End With

        Return True
    End Function

    ''' <summary>
    ''' isAdd and isEdit are always opposites, both taken from whether ContactLogID is Nothing.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Dim isAdd As Boolean = (.ContactLogID Is Nothing)
            Dim isEdit As Boolean = (.ContactLogID IsNot Nothing)
            Dim localCurrentState As State = New State(isAdd, isEdit)

            Return localCurrentState
        End With
    End Function

    ''' <summary>
    ''' Stores the new state for CurrentState. Then, for Save, Delete and Complete, it resets the
    ''' state permissions, sets the add-only override, and applies the result.
    ''' </summary>
    Public Sub RefreshState()

        Try

            With _cfg.Fields

                _currentState = GetState()
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .Main_CompleteContactLogButton.ControlPermissions.ResetState()


                ' A record being added cannot be completed, so the Complete button's state
                ' permission is Disabled until the record has an ID.
                If _currentState.Add Then

                    .Main_CompleteContactLogButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                End If

                ' Applied only after the reset and the add override, so ApplyPermissionType works
                ' from the final state permissions.
                .Main_CompleteContactLogButton.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ssex As ScreenDataException
            _cfg.SetAbortAndClose(ssex.ErrorType, ssex.Message, , ssex.ParameterText, ssex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(config:=_cfg, resumeId:="RefreshState")
            End If
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Saves only when Save is enabled and Main_PreSave passes. If Main_Save returns False, nothing
    ''' else happens and the screen stays as it is.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

        Dim isSaveOk As Boolean = True
        Dim isSaveGridsOK As Boolean = True
        Dim isRefresh As Boolean = False

        With _cfg.Fields

            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
                Exit Sub
            End If

            If Not _cfg.DataBinder.Main_PreSave() Then
                Exit Sub
            Else
                isSaveOk = _cfg.DataBinder.Main_Save()
                If isSaveOk Then
                    isRefresh = True
                End If
            End If

            ' Outcomes after a successful save: with close-on-save the dialog closes with OK;
            ' otherwise, without reset-on-save, the screen reinitialises on the current
            ' ContactLogID. With reset-on-save, the block below reinitialises without setting
            ' SpawnParameters. If both flags are True, the dialog result is set and the screen is
            ' refreshed.
            If isSaveOk And isSaveGridsOK Then
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    If Not _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        ' Copying ContactLogID into SpawnParameters before Refresh makes the
                        ' reload start from this record's current ID.
                        _cfg.SpawnParameters.ContactLogID = .ContactLogID
                        _cfg.Refresh()
                    End If
                End If
            End If

            If isSaveOk And isSaveGridsOK Then
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Closes the dialog with Cancel whatever the dirty state; no confirmation is asked for here.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub

    ''' <summary>
    ''' Proceeds only on Yes. The dialog closes with OK only when DataBinder.Delete reports success;
    ''' on failure it stays open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields

            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then

                Dim isDeleteOK As Boolean = False

                isDeleteOK = _cfg.DataBinder.Delete()
                If isDeleteOK Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End If
        End With

    End Sub

#Region " Action Procedures "

    ''' <summary>
    ''' Fills only empty selections, so values the user already chose are kept: ActionBy becomes the
    ''' current user and the priority combo gets the literal value 3.
    ''' </summary>
    Public Sub ActionDateDatePicker_ValueChanged_Action()
        With _cfg.Fields
            If .ActionByUIDComboBox.SelectedValue Is Nothing Then
                .ActionByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
            End If
            If .ActionPriorityIDComboBox.SelectedValue Is Nothing Then
                .ActionPriorityIDComboBox.SelectedValue = 3
            End If
        End With
    End Sub

    ''' <summary>
    ''' Fills CompletedBy with the current user only when nothing is selected.
    ''' </summary>
    Public Sub CompletedDateTimeDateTimePicker_ValueChanged_Action()

        With _cfg.Fields

            If .CompletedByUIDComboBox.SelectedValue Is Nothing Then
                .CompletedByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
            End If

        End With

    End Sub

    ''' <summary>
    ''' Always overwrites the completion time with APSV.SysDateTime, but keeps any CompletedBy
    ''' already chosen. It fills in the current user only when CompletedBy is empty.
    ''' </summary>
    Public Sub Main_CompleteContactLogButton_Action(sender As Object, e As EventArgs)
        With _cfg.Fields
            .CompletedDateTimeDateTimePicker.Value = APSV.SysDateTime
            If .CompletedByUIDComboBox.SelectedValue Is Nothing Then
                .CompletedByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID
            End If
        End With
    End Sub
#End Region

End Class
End Namespace
