' Runs the behaviour of the job editor screen: key presses, client selection, field changes and
' the Save and Cancel buttons, all through the shared Configuration, which supplies the fields,
' data binder, custom methods and dialog form. Each field-change handler marks the data binder
' dirty and calls Main_RefreshControlPermissions, which uses Main_IsValid to decide whether Save
' is enabled and how Cancel is captioned. Most handlers turn a ScreenDataException or any other
' exception into abort-and-close on the configuration, and then report a critical screen error
' from their Finally block. Code that sets field values wraps those writes in
' WFSV.IsSuppressEvents True/False. Saving runs pre-save, save, the optional close, post-save and
' then a refresh, in that order.
Imports CloudStreet.WinForms.Base ' all classes in the CloudStreet.WinForms.Base namespace
Imports CloudStreet.WinForms.Constants ' all classes in the CloudStreet.WinForms.Constants namespace
Imports CloudStreet.WinForms.Settings ' all classes in the CloudStreet.WinForms.Settings namespace
Imports MIRELIA.Common.DAL.Silos ' all classes in the MIRELIA.Common.DAL.Silos namespace
Imports MIRELIA.Common.Helpers ' all classes in the MIRELIA.Common.Helpers namespace

Namespace Job.Editor
Public Class BusinessLogic

    ''' <summary>
    ''' Set once by the constructor; every method reads fields, binder, custom methods and the
    ''' dialog form through it, so this instance serves only the screen whose configuration created
    ''' it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Assigned only by RefreshState through GetState, so it stays Nothing until RefreshState has
    ''' run once.
    ''' </summary>
    Private _currentState As State

    Friend ReadOnly Property CurrentState() As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' F7 and F8 move focus backwards and forwards, and F12 and F11 highlight Save and Cancel.
    ''' Alt+S and Alt+C act only when that button's current permission is Enabled; they select the
    ''' button first and then call its click handler directly with Nothing for sender and e.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg ' short code
                If e.KeyCode = System.Windows.Forms.Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                ElseIf (e.Alt() And (e.KeyCode = System.Windows.Forms.Keys.S)) Then
                    ' standard Alt-S handler for Save button
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                ElseIf (e.Alt() And (e.KeyCode = System.Windows.Forms.Keys.C)) Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException passes its own error type, parameter text and user message
            ' through; any other exception is recorded with code 19 and the exception object.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            ' The flag is checked on every exit path, so any abort that is pending on the
            ' configuration is reported, including one set in the Catch blocks above.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the client selector as a dialog with a null ClientID. Any result other than Cancel
    ''' copies the chosen ClientID and ClientName into the fields. There is no Try here, so
    ''' exceptions reach the caller.
    ''' </summary>
    Public Sub ClientIDSelectorButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            ' call with no spawnparameters
            Dim res As CloudStreet.WinForms.Layout.Screens.ScreenResult = MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration),
                                                                            New Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})
            If res.Result <> System.Windows.Forms.DialogResult.Cancel Then
                ' user had a return - have we changed something
                Dim previousClientID As Integer? = .ClientID
                WFSV.IsSuppressEvents = True
                .ClientID = DirectCast(res.Fields, Screens.Client.Selector.Fields).ClientID
                .ClientIDSelector.Value = DirectCast(res.Fields, Screens.Client.Selector.Fields).ClientName
                WFSV.IsSuppressEvents = False
                ' has the value changed; WARNING Does not cover a rollback or a resetting of the parent value to avoid refresh
                If previousClientID <> .ClientID OrElse (Not previousClientID.HasValue AndAlso .ClientID.HasValue) OrElse (previousClientID.HasValue AndAlso Not .ClientID.HasValue) Then
                    ' Reached only when the client really changed. In VB, <> on two Integer?
                    ' values yields Nothing when either side is Nothing, and If treats that as
                    ' False; the HasValue clauses above catch those cases. For example, Nothing
                    ' then 5 passes through the second clause, while 5 then 5 skips this call.
                    _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' The machine list depends on the client, so the machine selection is cleared first. With a
    ''' client, the combo is enabled and its list reloaded for that client. Without one, the combo
    ''' becomes ReadOnly. In both cases the data is marked dirty and permissions are refreshed.
    ''' </summary>
    Public Sub ClientIDSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                .MachineIDComboBox.SelectedValue = Nothing
                ' Combo Box
                If .ClientID.HasValue Then
                    .MachineIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    ' setup the comboboxcacheitems
                    SCREENDATA.MachineIDComboBox_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, True, Nothing, Nothing)
                    ' A failed load becomes a ScreenDataException, so the combo is not initialised
                    ' with bad data and the screen aborts.
                    If Not SCREENDATA.MachineIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.MachineIDComboBox_CACHEITEM, False, False)
                    ' initialise the combobox items
                    WFSV.IsSuppressEvents = True
                    ' The combo is rebuilt from the freshly cached list using the MACHINEID and
                    ' MACHINEFULLNAME fields.
                    .MachineIDComboBox.Initialize(SCREENDATA.MachineIDComboBox_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    .MachineIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.[ReadOnly]
                End If
                ' Set even when the client was cleared, since a removed client is still a change
                ' to save or cancel.
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only marks the data dirty and refreshes buttons; dependent fields for the date are
    ''' recomputed in JobDateDatePicker_Validated instead.
    ''' </summary>
    Public Sub JobDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Marks the data dirty and re-evaluates Save, because the job type is one of the required
    ''' fields in Main_IsValid.
    ''' </summary>
    Public Sub JobTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub MachineIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None)
                ' Unlike the job type, a machine change recomputes dependent fields at once; the
                ' result is kept on the configuration so an error flag can become an exception and
                ' a message can be shown.
                _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateDependantFields(sender, e)
                If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Dependent fields are recomputed only when the date text actually changed since the last
    ''' reset, so leaving the picker without editing does nothing.
    ''' </summary>
    Public Sub JobDateDatePicker_Validated(ByVal sender As Object, ByVal e As EventArgs)
        Try
            With _cfg.Fields
                If .JobDateDatePicker.HasTextChanged Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.UpdateDependantFields(sender, e)
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    ' Clearing the previous text makes the next validation without edits a no-op;
                    ' it is not reached if the custom method flagged an exception.
                    .JobDateDatePicker.ResetPrevText()
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Save becomes Enabled only when the data is dirty and Main_IsValid passes; otherwise it is
    ''' Disabled. Cancel is always Enabled, showing "&amp;Cancel" (Alt+C mnemonic) while dirty and
    ''' its default caption otherwise.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        ' A Static local in an instance method keeps the last seen dirty value between calls on
        ' this instance.
        Static s_isdirty As Boolean
        Dim isdirty As Boolean
        Dim isbasevalid As Boolean = True
        Dim butSaveFullMod, butSaveDeltaMod, butCancelDeltaMod As CloudStreet.WinForms.Security.PermissionType

        With _cfg.Fields
            isdirty = _cfg.DataBinder.IsDirty
            If Not Main_IsValid() Then isbasevalid = False
            If isdirty <> s_isdirty Then
                s_isdirty = isdirty
                If isdirty Then
                    butSaveFullMod = CloudStreet.WinForms.Security.PermissionType.[ReadOnly]
                    butCancelDeltaMod = CloudStreet.WinForms.Security.PermissionType.Disabled
                Else
                    butSaveFullMod = CloudStreet.WinForms.Security.PermissionType.Enabled
                    butCancelDeltaMod = CloudStreet.WinForms.Security.PermissionType.Enabled
                End If
            End If

            If (isdirty AndAlso isbasevalid) Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If
            If isdirty Then
                .MainCancelButton.Caption = "&Cancel"
            Else
                .MainCancelButton.ResetCaption()
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End With
    End Sub

    ''' <summary>
    ''' All four required values must be present, checked in order, and the first missing one
    ''' returns False; for example, a client and date with no job type gives False and Save stays
    ''' Disabled.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .ClientID.HasValue Then Return False
            If Not .JobDateDatePicker.Value.HasValue Then Return False
            If Not .JobTypeIDComboBox.SelectedValue.HasValue Then Return False
            If Not .MachineIDComboBox.SelectedValue.HasValue Then Return False
            Return True
        End With
    End Function


    Protected Function GetState() As State
        With _cfg.Fields
            ' The first argument is True and the second False when JobID has no value; with a
            ' JobID the two are reversed.
            Return New State(Not .JobID.HasValue, .JobID.HasValue)
        End With
    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()
                ' Resetting the state and then reapplying makes the Save button reflect its
                ' current permission settings again.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns without action unless Save is Enabled or pre-save succeeds. Main_Save's result
    ''' decides whether the dialog is marked OK and whether the refresh runs.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim isValid As Boolean = True
        Dim gridIsValid As Boolean = True
        Dim isSave As Boolean = False

        With _cfg.Fields
            ' If the screen data is not changed then don't let the user click the save button -> do nothing
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then Return
            ' saving the data is successful then you return a true value from the following method. Set the DialogResult to DialogOK.
            If Not _cfg.DataBinder.Main_PreSave() Then Return
            isValid = _cfg.DataBinder.Main_Save()
            If isValid Then
                isSave = True
            End If
            ' Close the screen.  This kicks in if the screen is changed to set "IsCloseOnSave"
            If isValid And gridIsValid Then
                ' Close-on-save takes precedence. Otherwise the screen refreshes only after
                ' post-save has run, because post-save reads JobID and the job type.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End If
            ' Post-save runs even when the save failed, receiving isValid so it can tell the two
            ' cases apart.
            Try
                ' perform any post save actions required.
                _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PostSave(sender, e, isValid)
                If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            Catch ex As Exception
                MainForm.LogCustomMethodException(ex)
                ' If post-save throws, the exception is logged and the refresh below is skipped.
                Exit Sub
            End Try
            ' Reset the screen after a successful save and the main screen is set to "IsResetOnSave"
            If isValid And gridIsValid Then
                ' The refresh (reset-on-save or not closing) comes only after post-save has finished.
                If _cfg.IsResetOnSave OrElse Not _cfg.IsCloseOnSave Then
                    ' Example: with IsCloseOnSave False, a successful save always refreshes the
                    ' screen. With IsCloseOnSave True and IsResetOnSave False, only the OK result
                    ' is set and no refresh happens.
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sets the Cancel result unconditionally, with no dirty check or confirmation; KeyDown's Alt+C
    ''' also reaches this with Nothing arguments.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End With
    End Sub

End Class
End Namespace
