' Drives the configuration editor screen: keyboard shortcuts, change tracking, save readiness and
' the save and cancel actions, all reached through the Configuration object held in _cfg. Each
' field change handler sets DataBinder.IsDirty and then calls Main_RefreshControlPermissions. That
' method combines the dirty flag with Main_IsValid to decide whether Save is enabled and how
' Cancel is captioned. RefreshState records a State derived from whether ConfigID has a value and
' reapplies the Save button's permissions. Saving runs Main_PreSave and then Main_Save on the data
' binder, then closes, reloads or resets the screen according to flags on the configuration, while
' failures in the event handlers are routed into SetAbortAndClose and then
' MainForm.ScreenCriticalError.
Imports MIRELIA.Common.Structures
Imports CloudStreet.WinForms.Base
Imports MIRELIA.Common
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security


Namespace Config.Editor

    ''' <summary>
    ''' BusinessLogic holds all the main user authored screen logic.
    ''' 
    ''' This class has the following areas:
    ''' IsValid
    ''' RefreshState
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Configuration supplied at construction; every method reaches the fields, data binder,
        ''' dialog form, spawn parameters and abort state through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Holds the value last produced by GetState inside RefreshState, and keeps the type's
        ''' default until RefreshState has run at least once.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property
        Private _currentState As State

        ''' <summary>
        ''' The reference is stored once and never replaced, so this instance always works against
        ''' the configuration it was created with.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region "Main Screen Functions"

        ''' <summary>
        ''' Handles the KeyDown event.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            ' Each recognised key performs one action and then exits, so a single key press never
            ' reaches two branches; keys not listed fall through with no effect.
            Try
                With _cfg
                    ' F7 and F8 both move focus relative to the screen's active control, differing
                    ' only in the flag passed to SelectNextControl.
                    If (e.KeyCode = Keys.F7) Then
                        'if user presses F7
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    End If

                    If (e.KeyCode = Keys.F8) Then
                        'if user presses F8
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    End If

                    ' F12 only highlights the Save button; unlike Alt+S it does not run the save.
                    If (e.KeyCode = Keys.F12) Then
                        'if user presses F12 (save)
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub
                    End If

                    ' Alt+S saves only when the button is currently Enabled, matching what a mouse
                    ' click could do. Selecting the button first moves focus off the field being
                    ' edited before the click logic runs.
                    If (e.Alt = True) And (e.KeyCode = Keys.S) Then
                        'if user presses ALT + S (save)
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' MainSaveButton_Click has no Try block of its own and repeats the
                            ' permission check, so an exception from the save surfaces in this
                            ' method's Catch blocks and can abort the screen.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    ' F11 only highlights the Cancel button; it does not cancel.
                    If (e.KeyCode = Keys.F11) Then
                        'if user presses F11 (cancel)
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub
                    End If

                    ' Alt+C follows the same pattern as Alt+S: permission check, select, then run
                    ' the click logic, which sets the Cancel dialog result.
                    If (e.Alt = True) And (e.KeyCode = Keys.C) Then
                        'if user presses ALT + C (cancel)
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type and user message. Any other
                ' exception is reported as ScreenUnhandledException with the exception attached.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Checked in Finally so the critical-error report runs whenever the abort flag is
                ' set once the handler finishes, whichever Catch set it.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub


#End Region


#Region "Control Functions"

        ''' <summary>
        ''' Handles the Control CompanyEmailAddressTextBox and related code.
        ''' </summary>
        Public Sub CompanyEmailAddressTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Like every field handler below, any edit marks the data binder dirty before
            ' refreshing permissions. The order matters because the refresh reads IsDirty to
            ' decide whether Save can be enabled.
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles the Control CompanyFooterTextTextBox and related code.
        ''' </summary>
        Public Sub CompanyFooterTextTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles the Control CurrentDateTimeDateTimePicker and related code.
        ''' </summary>
        Public Sub CurrentDateTimeDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' The date picker reports changes through ValueChanged rather than TextChanged, but
            ' the effect is the same: dirty flag first, then permissions.
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub


        ''' <summary>
        ''' Handles the Control OrderNumberPrefixTextBox and related code.
        ''' </summary>
        Public Sub OrderNumberPrefixTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Same pattern as the other field handlers; a failure inside the refresh is caught
            ' here and can close the screen.
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles the Control QuotePriceDetailsTextTextBox and related code.
        ''' </summary>
        Public Sub QuotePriceDetailsTextTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles the Control QuoteResponsibilityTextTextBox and related code.
        ''' </summary>
        Public Sub QuoteResponsibilityTextTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles the Control QuoteServiceExchangeTextTextBox and related code.
        ''' </summary>
        Public Sub QuoteServiceExchangeTextTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles the Control ReportAddressTextTextBox and related code.
        ''' </summary>
        Public Sub ReportAddressTextTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles the Control ReportContactTextTextBox and related code.
        ''' </summary>
        Public Sub ReportContactTextTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles the Control ReportFileFolderTextBox and related code.
        ''' </summary>
        Public Sub ReportFileFolderTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Same pattern: mark dirty, refresh Save and Cancel, report any abort.
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles the Control TestEmailAddressTextBox and related code.
        ''' </summary>
        Public Sub TestEmailAddressTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Same pattern as the handlers above.
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry)
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region "IsValid Functions"

        ''' <summary>
        ''' Update the ControlPermissions of the controls for this mode
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields

                ' Snapshot of IsDirty taken once; every decision below uses this value rather than
                ' rereading the binder.
                Dim dataBinderPreviousDirtyState As Boolean = _cfg.DataBinder.IsDirty
                ' Static local: it keeps its value between calls on this instance and starts as
                ' False, so it holds the dirty state seen by an earlier call.
                Static dataBinderPreviousDirty As Boolean

                Dim isValid As Boolean = True

                ' Validation runs on every call, whether or not the dirty flag has changed.
                If Not Main_IsValid() Then
                    isValid = False
                End If

                Dim modeEnable As PermissionType
                Dim modeCancel As PermissionType

                ' The remembered flag is updated only when the current state differs from it.
                ' Example: on the first edit the remembered value is False and the current one
                ' True, so it becomes True and the ReadOnly/Disabled pair is chosen.
                If dataBinderPreviousDirtyState <> dataBinderPreviousDirty Then
                    dataBinderPreviousDirty = dataBinderPreviousDirtyState
                    If dataBinderPreviousDirtyState = True Then
                        modeEnable = PermissionType.ReadOnly
                        modeCancel = PermissionType.Disabled
                    Else
                        modeEnable = PermissionType.Enabled
                        modeCancel = PermissionType.Enabled
                    End If
                End If

                'Main Save -------------------------------------------------------------------------

                If dataBinderPreviousDirtyState = True And isValid = True Then
                    ' Reached only when there are unsaved changes and the screen validates. Dirty
                    ' with ConfigID missing, or clean with valid data, both fall to Disabled
                    ' below.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

                'Main Cancel -------------------------------------------------------------------------

                If dataBinderPreviousDirtyState = False Then
                    ' With no pending changes the button goes back to its default caption; once
                    ' dirty it reads Cancel, with the ampersand making C its mnemonic.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                ' Cancel stays enabled in both states; only its caption changes.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End With
        End Sub

        ''' <summary>
        ''' Sets and then Gets a boolean value that reflects whether this screen is ready to be saved.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            With _cfg.Fields

                ' Only presence is checked, so an empty ApplicationTitle still counts as valid. A
                ' missing title or a ConfigID without a value makes the screen invalid and keeps
                ' Save disabled.
                If .ApplicationTitle Is Nothing Then
                    Return False
                End If

                If Not .ConfigID.HasValue Then
                    Return False
                End If

                Return True
            End With

        End Function


#End Region

#Region "RefreshState Functions"

        ''' <summary>
        ''' Picks one of two State values from whether ConfigID has a value; no other field is
        ''' consulted.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields
                If Not .ConfigID.HasValue Then
                    Return New State(True, False)
                Else
                    Return New State(False, True)
                End If

            End With

        End Function
#End Region


#Region "Refresh State"

        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    ' CurrentState is updated before the permissions are reapplied, so anything
                    ' reading it during ApplyPermissionType would see the new value.
                    _currentState = GetState()

                    'MainSaveButton
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' Only the Save button is reset and reapplied here; Cancel keeps whatever
                    ' permissions were last set by Main_RefreshControlPermissions.
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub
#End Region

#Region "Save / Cancel Handlers"

        ''' <summary>
        ''' Not wrapped in Try, so exceptions from PreSave, Save or Refresh propagate to whoever
        ''' raised the click or called this method.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As System.EventArgs)

            Dim setSavedFlag As Boolean = True
            ' Never changed after this, so the post-save branches depend only on the save result
            ' and the configuration flags.
            Dim setDoCloseOnSaveFlag As Boolean = True
            Dim saveCompleted As Boolean = False

            With _cfg.Fields
                ' Guards against running when the button is not Enabled, which also covers calls
                ' that bypass the button such as the Alt+S shortcut.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then
                    Exit Sub
                End If

                ' A False from Main_PreSave abandons the save without touching the screen;
                ' otherwise Main_Save's result decides whether any follow-up runs.
                If _cfg.DataBinder.Main_PreSave() = False Then
                    Exit Sub
                Else
                    setSavedFlag = _cfg.DataBinder.Main_Save()
                    If setSavedFlag = True Then
                        saveCompleted = True
                    End If

                    If setSavedFlag = True And setDoCloseOnSaveFlag = True Then

                        ' IsCloseOnSave takes precedence: the dialog result becomes OK. Otherwise,
                        ' unless a reset is requested, the screen reloads in place with the saved
                        ' record.
                        If _cfg.IsCloseOnSave Then
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        ElseIf Not _cfg.IsResetOnSave Then

                            'stay open and load the newly saved ConfigID so future changes do not create a new one

                            _cfg.IsInitialised = False
                            ' IsInitialised is cleared and the saved ConfigID copied into the
                            ' spawn parameters before Refresh, so that call sees both.
                            _cfg.SpawnParameters.ConfigID = .ConfigID
                            _cfg.Refresh()
                        End If

                    End If

                    If setSavedFlag = True And setDoCloseOnSaveFlag = True Then
                        ' Runs after the close check, so when both IsCloseOnSave and IsResetOnSave
                        ' are set the dialog result is OK and the screen is still refreshed.
                        ' Unlike the branch above, SpawnParameters.ConfigID is left as it was.
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Handles the Control CancelButton and related code.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Sets the Cancel result without checking the dirty flag or asking for
                ' confirmation, so pending edits are not saved by this path.
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End With
        End Sub

#End Region


    End Class

End Namespace
