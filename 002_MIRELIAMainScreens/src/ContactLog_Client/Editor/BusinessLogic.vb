' Implements the screen logic for an editor that adds or edits one contact log record. It reacts
' to key presses, control changes and button clicks through a shared Configuration that holds the
' fields, the data binder, the dialog form and the spawn parameters. Almost every edit handler
' marks the binder dirty and then calls Main_RefreshControlPermissions, which enables or disables
' Save, Cancel, Delete and the Complete button from the dirty flag, the validity of the required
' fields and whether a record ID exists. RefreshState is separate: it sets the state-based
' permissions from the add or existing state and then applies them. Save, Cancel and Delete close
' the dialog by setting its DialogResult, or reinitialise and refresh it.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Constants
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace ContactLog_Client.Editor

    ''' <summary>
    ''' Holds no record data of its own; everything it reads or changes is reached through the
    ''' Configuration passed to the constructor, and its only other state is CurrentState and the
    ''' last seen dirty flag.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen context: the fields, data binder, dialog form, spawn parameters and abort
        ''' flags are all reached through this one reference.
        ''' </summary>
        Private ReadOnly _cfg As Configuration


        Public Sub New(config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' Read-only auto-property that RefreshState sets through its backing field _CurrentState;
        ''' it is Nothing until RefreshState has run once.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        ''' <summary>
        ''' Forwards the click to the action routine held by the configuration's BusinessLogic.
        ''' Unlike the other handlers it has no Try/Catch, so an exception in the action is not
        ''' turned into an abort and close.
        ''' </summary>
        Public Sub Main_CompleteContactLogButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                _cfg.BusinessLogic.Main_CompleteContactLogButton_Action(sender, e)
            End With
        End Sub

        ''' <summary>
        ''' Keyboard shortcuts: F7 and F8 call the configuration's SelectNextControl with False and
        ''' True, F12 and F11 highlight Save and Cancel, and Alt+S or Alt+C select the button and
        ''' run its click. The click runs only when the button's current permission is Enabled, so a
        ''' shortcut cannot bypass a disabled button.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg

                    ' Because "=" binds tighter than "And", the Alt tests below read as e.Alt And
                    ' (e.KeyCode = key). The F keys are tested first, so pressing one of them
                    ' never falls through to the Alt branches.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainSaveButton.Select()
                            ' Sender and event args are passed as Nothing; MainSaveButton_Click
                            ' does not read them.
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If
                End With
            Catch se As ScreenDataException
                ' Every handler in this class uses the same pattern. A ScreenDataException passes
                ' its own error type, message, parameter text and user message to
                ' SetAbortAndClose. Any other exception is recorded as ScreenUnhandledException.
                ' The Finally block then shows the critical error once IsAbortAndClose is set,
                ' whether the flag was raised here or earlier.
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Reloads the contact choices whenever the client ID changes. The old contact is cleared
        ''' first, so a contact from another client can never stay selected.
        ''' </summary>
        Public Sub ClientID_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    .ContactIDComboBox.SelectedValue = Nothing
                    If .ClientID.HasValue Then
                        .ContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                        ' The second argument is True only while adding, because ContactLogID has
                        ' no value yet. A failed result is thrown as a ScreenDataException and
                        ' handled by the Catch below, which aborts the screen.
                        SCREENDATA.ContactIDComboBox_CACHEITEM = APSV.DataLayer.Contact_SimpleList.Get(.ClientID, Not .ContactLogID.HasValue, Nothing)
                        If Not SCREENDATA.ContactIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.ContactIDComboBox_CACHEITEM, False, False)
                        ' IsSuppressEvents is set around Initialize and cleared straight after, so
                        ' the flag covers only the repopulation of the combo.
                        WFSV.IsSuppressEvents = True
                        .ContactIDComboBox.Initialize(SCREENDATA.ContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME)
                        WFSV.IsSuppressEvents = False
                    Else
                        ' Without a client there is no contact list, so the combo is set ReadOnly.
                        .ContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If
                    If .ClientID.HasValue Then
                        ' Looks up the client again by ID and shows its name. When no client is
                        ' set, the name box is cleared so it never shows a stale name.
                        .ClientNameTextBox.Value = APSV.DataLayer.Client.Get(Nothing, .ClientID, Nothing, Nothing).GetSingleValue(Of String)(Common.DAL.Silos.Client.Fields.CLIENTNAME, True)
                    Else
                        .ClientNameTextBox.Value = Nothing
                    End If
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' This handler and the six like it below treat any edit as a change. Each one marks the
        ''' binder dirty and recomputes button permissions, so Save enables as soon as the required
        ''' fields are filled.
        ''' </summary>
        Public Sub ActionByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub ActionDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub ActionPriorityIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub CompletedByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub CompletedDateTimeDateTimePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub NotesTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub SubjectTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        Public Sub ContactIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Entry, Nothing)
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#Region " Event Actions "

        ''' <summary>
        ''' Runs the defaulting action only when the picker's text differs from its previous text.
        ''' ResetPrevText then records the current text, so validating again with no further edit
        ''' does nothing.
        ''' </summary>
        Public Sub ActionDateDatePicker_Validated(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .ActionDateDatePicker.HasTextChanged Then
                        _cfg.BusinessLogic.ActionDateDatePicker_ValueChanged_Action()
                        .ActionDateDatePicker.ResetPrevText()
                    End If
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Same pattern as the action-date picker: a real change fills in a default completed-by
        ''' user, and the previous text is reset afterwards.
        ''' </summary>
        Public Sub CompletedDateTimeDateTimePicker_Validated(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If .CompletedDateTimeDateTimePicker.HasTextChanged Then
                        _cfg.BusinessLogic.CompletedDateTimeDateTimePicker_ValueChanged_Action()
                        .CompletedDateTimeDateTimePicker.ResetPrevText()
                    End If
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Last dirty flag seen by Main_RefreshControlPermissions; it starts False. The Complete
        ''' button's modal permission is updated only when the flag changes.
        ''' </summary>
        Private IsDirtyPrevious As Boolean

        ''' <summary>
        ''' Recomputes modal permissions on every call. Example: on a new record the first edit
        ''' makes isDirty True against a previous False, so Complete becomes Disabled. If Notes and
        ''' Subject are both set, Save becomes Enabled, and Cancel is captioned "&amp;Cancel".
        ''' Delete stays Disabled because ContactLogID has no value.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            Dim saveButtonState, cancelButtonState As PermissionType
            With _cfg.Fields
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim isMainValid As Boolean = True

                If Not Main_IsValid() Then isMainValid = False

                ' Complete is touched only on a clean-to-dirty or dirty-to-clean change: Disabled
                ' while there are unsaved edits, Enabled once clean again. While the flag stays
                ' the same, its modal permission is left as it was.
                If isDirty = IsDirtyPrevious Then
                Else
                    IsDirtyPrevious = isDirty
                    If isDirty Then
                        saveButtonState = PermissionType.ReadOnly
                        cancelButtonState = PermissionType.Disabled
                    Else
                        saveButtonState = PermissionType.Enabled
                        cancelButtonState = PermissionType.Enabled
                    End If
                    .Main_CompleteContactLogButton.ControlPermissions.ModalPermissionType = cancelButtonState
                End If

                ' Save is enabled only when there are unsaved changes and Main_IsValid passes;
                ' either check failing disables it.
                If Not isDirty Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                ElseIf Not isMainValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                End If

                ' While there are unsaved changes the caption becomes "&Cancel", where the
                ' ampersand gives the Alt+C mnemonic; otherwise the button's own caption is
                ' restored. Cancel itself is always enabled.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

                ' Delete needs a record that exists, so it is enabled only when ContactLogID has a
                ' value.
                If .ContactLogID.HasValue Then
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

            End With

        End Sub

        ''' <summary>
        ''' The required fields are Notes and Subject. Only a Nothing value fails the check, so
        ''' whether blank text counts as missing depends on what the text boxes return for empty
        ''' input.
        ''' </summary>
        Public Function Main_IsValid() As Boolean
            'Steps:
            '  1.   Confirm screen validation is complete
            '  2.   Return expression
            With _cfg.Fields
                If .NotesTextBox.Value Is Nothing Then Return False
                If .SubjectTextBox.Value Is Nothing Then Return False
                Return True
            End With
        End Function

        ' Sets the current state
        Protected Function GetState() As State
            'Steps:
            '  1.   Preliminaries
            '  2.   Generate the current state definitions
            '  4.   Return State

            '  1.   Preliminaries
            With _cfg.Fields

                '  2.   Generate the current state definitions
                Dim isAddState As Boolean = Not .ContactLogID.HasValue
                ' The two flags are always opposite: exactly one of add or existing is True for
                ' any ContactLogID.
                Dim isExistingState As Boolean = .ContactLogID.HasValue
                Dim state As New State(isAddState, isExistingState)

                '  4.  Return state
                Return state
            End With
        End Function

        Public Sub RefreshState()
            'Steps:
            '  1.   Preliminaries
            '  2.   Evaluate state definitions
            '  3.   Reset control permissions states
            '  4.   Enforce security permissions based on state
            '  5.   Apply state permission types

            Try
                '  1.   Preliminaries
                With _cfg.Fields

                    '  2.   Evaluate state definitions and store 
                    _CurrentState = GetState()

                    '  3.   Reset control permissions states
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' Resetting before the state rule is applied means a Disabled state left over
                    ' from an earlier add state does not carry over once the record has an ID.
                    .MainDeleteButton.ControlPermissions.ResetState()
                    ' A log in the add state has not been saved, so its Complete button is
                    ' disabled by state, whatever its modal permission.
                    .Main_CompleteContactLogButton.ControlPermissions.ResetState()

                    '  4.   Enforce security permissions based on state
                    If _CurrentState.Add Then .Main_CompleteContactLogButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    '  5.   Apply state permission types
                    .Main_CompleteContactLogButton.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()
                    .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                End With
            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se.ErrorType, se.Message, Nothing, se.ParameterText, se.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Saves only when Save is enabled and the binder's pre-save step succeeds. After a
        ''' successful save the dialog either closes with OK, reloads the same form in edit mode for
        ''' the saved ID, or resets, depending on IsCloseOnSave and IsResetOnSave.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            'Steps:
            '  1.   Preliminaries and setup variables and UI
            '  2.   Save code
            '  3.   On successful completion...

            Dim isSuccess As Boolean = True
            Dim isCloseOnSave As Boolean = True
            Dim isSomethingToSave As Boolean = False

            With _cfg.Fields

                '  1.   Preliminaries and setup variables and UI
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then
                    ' This statement prevents saving if save permission is not available:
                    Exit Sub
                End If

                ' A False result from Main_PreSave stops the save before Main_Save is called, and
                ' the form stays open as it is.
                If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

                '  2.   Save code
                isSuccess = _cfg.DataBinder.Main_Save()
                If isSuccess Then isSomethingToSave = True

                '  3.   On successful completion...
                If isSuccess And isCloseOnSave Then

                    ' Setting DialogResult on a modal form closes it and returns OK to the caller.
                    If _cfg.IsCloseOnSave Then
                        ' Close the window
                        CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                    Else
                        If Not _cfg.IsResetOnSave Then
                            ' Set form to edit mode with a respect to the newly saved ID in the spawn parameters
                            ' and refresh it:
                            _cfg.IsInitialised = False
                            ' Copies the record ID from the fields into the spawn parameters.
                            ' Refresh then reloads the form in edit mode for that record, with
                            ' IsInitialised cleared so that setup runs again.
                            _cfg.SpawnParameters.ContactLogID = .ContactLogID

                            _cfg.Refresh()
                        End If
                    End If
                End If

                ' This check is independent of the branch above, so whenever IsResetOnSave is set,
                ' a successful save reinitialises and refreshes the form.
                If isSuccess And isCloseOnSave AndAlso _cfg.IsResetOnSave Then
                    ' Reset the window
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End With
        End Sub

        ''' <summary>
        ''' Closes the dialog with Cancel at once, with no prompt about unsaved changes.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
            End With
        End Sub

        ''' <summary>
        ''' Asks for confirmation before deleting. The dialog closes with OK only when the binder
        ''' reports that the delete succeeded; a No answer or a failed delete leaves the form open.
        ''' </summary>
        Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields

                Dim msg As DialogResult = MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False)
                If msg = DialogResult.Yes Then
                    Dim success As Boolean = False
                    success = _cfg.DataBinder.Delete()
                    If success Then CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK
                End If
            End With
        End Sub


        ''' <summary>
        ''' Fills in defaults when an action date is entered: the current user as the action-by user
        ''' and 3 as the priority. Each default applies only to a combo that has no value, so a
        ''' choice the user already made is never overwritten.
        ''' </summary>
        Public Sub ActionDateDatePicker_ValueChanged_Action()
            With _cfg.Fields

                If Not .ActionByUIDComboBox.SelectedValue.HasValue Then .ActionByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID

                If Not .ActionPriorityIDComboBox.SelectedValue.HasValue Then .ActionPriorityIDComboBox.SelectedValue = 3

            End With
        End Sub

        ''' <summary>
        ''' Defaults the completed-by user to the current user only when none is selected.
        ''' </summary>
        Public Sub CompletedDateTimeDateTimePicker_ValueChanged_Action()
            With _cfg.Fields

                If Not .CompletedByUIDComboBox.SelectedValue.HasValue Then .CompletedByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID

            End With
        End Sub


        ''' <summary>
        ''' Stamps the completion time with APSV.SysDateTime, replacing any value already entered.
        ''' It then fills the completed-by user only if it is empty.
        ''' </summary>
        Public Sub Main_CompleteContactLogButton_Action(sender As Object, e As EventArgs)
            With _cfg.Fields

                .CompletedDateTimeDateTimePicker.Value = APSV.SysDateTime
                If Not .CompletedByUIDComboBox.SelectedValue.HasValue Then .CompletedByUIDComboBox.SelectedValue = WFSV.CurrentUser.UserID

            End With
        End Sub

    End Class

End Namespace
