' Runs the behaviour of a timesheet editor dialog: keyboard shortcuts, cascading reloads of
' dependent pick lists, Save/Cancel/Delete button state, and the save, cancel and delete actions.
' Everything reads and writes through the shared Configuration (_cfg), which holds the Fields, the
' DataBinder, the dialog form and the abort flags. Selecting a client reloads the machine and job
' lists, a machine reloads the jobs, and a job reloads the engineers. Each change marks the binder
' dirty and then calls Main_RefreshControlPermissions, which uses Main_IsValid to decide whether
' Save is enabled. Event handlers turn failures into SetAbortAndClose, and their Finally block
' reports a critical error once the abort flag is set.
Imports CloudStreet
Imports MIRELIA.Common.Helpers

Namespace Timesheet.Editor
''' <summary>
''' Holds no data of its own apart from the Configuration it was built with and the last State
''' computed by RefreshState.
''' </summary>
Public Class BusinessLogic
    ''' <summary>
    ''' Shared screen context for every handler here: Fields, DataBinder, DialogForm,
    ''' SpawnParameters and the abort/close flags are all reached through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Only assigned in RefreshState, so it is Nothing until RefreshState has run at least once.
    ''' </summary>
    Private _currentState As State

    ''' <summary>
    ''' Exposes the state cached by the last RefreshState call; it is not recomputed when read.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    ''' <summary>
    ''' Only stores the configuration; no controls are touched until a handler or RefreshState is
    ''' called.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
#Region "KeyDown"
    ''' <summary>
    ''' Keyboard shortcuts for the screen. Each recognised key exits straight away, and Exit Sub
    ''' still runs the Finally block, so an abort raised by a save or cancel is reported.
    ''' </summary>
    Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg
                ' F7 and F8 make the same SelectNextControl call from the active control with the
                ' boolean flipped, so the two keys step through the controls in opposite
                ' directions.
                If e.KeyCode = Windows.Forms.Keys.F7 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Exit Sub
                End If
                If e.KeyCode = Windows.Forms.Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Exit Sub
                End If
                ' F12 and F11 only highlight the Save and Cancel buttons; they do not run them.
                If e.KeyCode = Windows.Forms.Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Exit Sub
                End If
                ' VB comparison binds tighter than And, so this reads as Alt held together with
                ' KeyCode equal to S.
                If e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
                    ' The shortcut only acts while Save is currently Enabled, so it cannot bypass
                    ' the permission logic. MainSaveButton_Click repeats this check on its own
                    ' anyway.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        ' The click handler is called directly with Nothing for sender and e; it
                        ' must not depend on either argument.
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
                If e.KeyCode = Windows.Forms.Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Exit Sub
                End If
                ' Alt+C mirrors Alt+S: it checks the Cancel button's current permission, selects
                ' the button, then calls the cancel handler.
                If e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            ' A ScreenDataException carries its own error type, parameter text and user message,
            ' which are passed on unchanged so the user sees the specific failure.
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            ' Any other exception is recorded as an unhandled screen error, with the exception
            ' object itself passed in place of a message.
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Runs on every exit path, so any failure flagged by SetAbortAndClose, including one
            ' set by a called handler, is reported with this method's name.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "KeyDown")
        End Try
    End Sub 'KeyDown
#End Region
#Region "_ControlEventHandlers"
#Region "ClientIDSelector"
#Region "ClientIDSelectorButton_Click"
    ''' <summary>
    ''' Opens the client selector dialog and copies the chosen client into the form. It has no
    ''' Try/Catch, unlike the other handlers.
    ''' </summary>
    Public Sub ClientIDSelectorButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' The selector is spawned with no preselected ClientID.
            Dim result = MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {.ClientID = Nothing})
            ' Any result other than Cancel is taken as a selection, and the ID and name are read
            ' from the dialog's Fields.
            If result.Result <> Windows.Forms.DialogResult.Cancel Then
                ' The old ID is kept so the cascade below only runs when the client actually
                ' changed.
                Dim prevValue = .ClientID
                ' Events are suppressed while both the ID and the display text are set, so the
                ' selector's own TextChanged handling does not fire halfway through; it is
                ' triggered once, explicitly, below.
                WinForms.Settings.WFSV.IsSuppressEvents = True
                .ClientID = CType(result.Fields, Client.Selector.Fields).ClientID
                .ClientIDSelector.Value = CType(result.Fields, Client.Selector.Fields).ClientName
                WinForms.Settings.WFSV.IsSuppressEvents = False
                ' With Nullable values, <> returns Nothing when either side is Nothing, and If
                ' treats that as False. The two extra clauses catch a change to or from no value.
                ' Example: prev Nothing and new 7 fails the first test but passes the second; prev
                ' 5 and new 5 passes none, so nothing is reloaded.
                If prevValue <> .ClientID OrElse (Not prevValue.HasValue AndAlso .ClientID.HasValue) OrElse (prevValue.HasValue AndAlso Not .ClientID.HasValue) Then
                    _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
                End If
            End If
        End With
    End Sub 'ClientIDSelectorButton_Click
#End Region
    ''' <summary>
    ''' Reacts to a new client by clearing and reloading the job and machine lists. A failed lookup
    ''' is thrown as a ScreenDataException and ends in abort and close.
    ''' </summary>
    Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Clearing happens outside any suppressed-events section, unlike the Initialize
                ' calls below.
                .JobIDComboBox.SelectedValue = Nothing
                ' The job list needs both a client and a machine. With either one missing, the job
                ' combo is made read-only and stays cleared.
                If .ClientID.HasValue And .MachineIDComboBox.SelectedValue.HasValue Then
                    .JobIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
                    ' The lookup result is kept in SCREENDATA, and its Data then feeds the combo.
                    ' Success must be checked before Data is used.
                    SCREENDATA.JobIDComboBox_CACHEITEM = APSV.DataLayer.Job_SimpleList.Get(.ClientID, False, .MachineIDComboBox.SelectedValue)
                    If Not SCREENDATA.JobIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.JobIDComboBox_CACHEITEM, False, False)
                    ' Events are suppressed only around Initialize, so filling the list does not
                    ' trigger JobIDComboBox_SelectedValueChanged and reload the engineers.
                    WinForms.Settings.WFSV.IsSuppressEvents = True
                    .JobIDComboBox.Initialize(SCREENDATA.JobIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Job_SimpleList.Fields.JOBID, Common.DAL.Silos.Job_SimpleList.Fields.FULLJOBNUMBER)
                    WinForms.Settings.WFSV.IsSuppressEvents = False
                Else
                    .JobIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                ' The machine is cleared after the job list step, so the job check above sees
                ' whatever machine was selected when this handler began.
                .MachineIDComboBox.SelectedValue = Nothing
                If .ClientID.HasValue Then
                    .MachineIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
                    ' Machines are listed for the client alone; the two Nothing arguments apply no
                    ' further filter.
                    SCREENDATA.MachineIDComboBox_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, False, Nothing, Nothing)
                    If Not SCREENDATA.MachineIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.MachineIDComboBox_CACHEITEM, False, False)
                    WinForms.Settings.WFSV.IsSuppressEvents = True
                    .MachineIDComboBox.Initialize(SCREENDATA.MachineIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEID, Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEFULLNAME)
                    WinForms.Settings.WFSV.IsSuppressEvents = False
                Else
                    .MachineIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                ' Any client change marks the record dirty, whether or not the lookups returned
                ' rows.
                _cfg.DataBinder.IsDirty = True
                ' Recomputes Save, Cancel and Delete after the change; the interaction-type
                ' argument is not read by that method.
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "ClientIDSelector_TextChanged")
        End Try
    End Sub 'ClientIDSelector_TextChanged
#End Region
    ''' <summary>
    ''' The plain value-changed handlers for the time and date pickers only mark the record dirty
    ''' and refresh button permissions; validation happens in the Validated handlers.
    ''' </summary>
    Public Sub TimeInTimeTimePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "TimeInTimeTimePicker_ValueChanged")
        End Try
    End Sub 'TimeInTimeTimePicker_ValueChanged
    Public Sub TimeOutTimeTimePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "TimeOutTimeTimePicker_ValueChanged")
        End Try
    End Sub 'TimeOutTimeTimePicker_ValueChanged
    Public Sub TimesheetDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "TimesheetDateDatePicker_ValueChanged")
        End Try
    End Sub 'TimesheetDateDatePicker_ValueChanged
    Public Sub TravelHoursTimeTimePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "TravelHoursTimeTimePicker_ValueChanged")
        End Try
    End Sub 'TravelHoursTimeTimePicker_ValueChanged
    Public Sub WorkHoursTimeTimePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "WorkHoursTimeTimePicker_ValueChanged")
        End Try
    End Sub 'WorkHoursTimeTimePicker_ValueChanged
    ''' <summary>
    ''' Same job-list rebuild as in ClientIDSelector_TextChanged, but the machine list itself is
    ''' left alone.
    ''' </summary>
    Public Sub MachineIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' The current job no longer fits the new machine, so it is cleared before the list
                ' is rebuilt or made read-only.
                .JobIDComboBox.SelectedValue = Nothing
                If .ClientID.HasValue And .MachineIDComboBox.SelectedValue.HasValue Then
                    .JobIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
                    SCREENDATA.JobIDComboBox_CACHEITEM = APSV.DataLayer.Job_SimpleList.Get(.ClientID, False, .MachineIDComboBox.SelectedValue)
                    If Not SCREENDATA.JobIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.JobIDComboBox_CACHEITEM, False, False)
                    WinForms.Settings.WFSV.IsSuppressEvents = True
                    .JobIDComboBox.Initialize(SCREENDATA.JobIDComboBox_CACHEITEM.Data, Common.DAL.Silos.Job_SimpleList.Fields.JOBID, Common.DAL.Silos.Job_SimpleList.Fields.FULLJOBNUMBER)
                    WinForms.Settings.WFSV.IsSuppressEvents = False
                Else
                    .JobIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "MachineIDComboBox_SelectedValueChanged")
        End Try
    End Sub 'MachineIDComboBox_SelectedValueChanged
    ''' <summary>
    ''' Reloads the engineers for the selected job, or makes the engineer combo read-only when no
    ''' job is selected.
    ''' </summary>
    Public Sub JobIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' The engineer is cleared first, so a previously chosen engineer never remains
                ' paired with a different job.
                .EngineerUIDComboBox.SelectedValue = Nothing
                If .JobIDComboBox.SelectedValue.HasValue Then
                    .EngineerUIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.Enabled
                    ' The engineer lookup is keyed only on the job ID; the first argument is
                    ' passed as Nothing.
                    SCREENDATA.EngineerUIDComboBox_CACHEITEM = APSV.DataLayer.JobEngineer.Get(Nothing, .JobIDComboBox.SelectedValue)
                    If Not SCREENDATA.EngineerUIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.EngineerUIDComboBox_CACHEITEM, False, False)
                    WinForms.Settings.WFSV.IsSuppressEvents = True
                    .EngineerUIDComboBox.Initialize(SCREENDATA.EngineerUIDComboBox_CACHEITEM.Data, Common.DAL.Silos.JobEngineer.Fields.ENGINEERUID, Common.DAL.Silos.JobEngineer.Fields.ENGINEERUSERDISPLAYNAME)
                    WinForms.Settings.WFSV.IsSuppressEvents = False
                Else
                    .EngineerUIDComboBox.ControlPermissions.DependencyPermissionType = WinForms.Security.PermissionType.ReadOnly
                End If
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "JobIDComboBox_SelectedValueChanged")
        End Try
    End Sub 'JobIDComboBox_SelectedValueChanged
    ''' <summary>
    ''' Choosing an engineer has no dependants, so it only marks the record dirty and refreshes
    ''' button permissions.
    ''' </summary>
    Public Sub EngineerUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(Nothing)
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "EngineerUIDComboBox_SelectedValueChanged")
        End Try
    End Sub 'EngineerUIDComboBox_SelectedValueChanged
    ''' <summary>
    ''' Runs the screen's custom validation for the time-in picker, but only when its text changed
    ''' since the last validation, so leaving the control unedited costs nothing.
    ''' </summary>
    Public Sub TimeInTimeTimePicker_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Everything below is skipped when the text is unchanged, including the custom
                ' method and any message.
                If .TimeInTimeTimePicker.HasTextChanged Then
                    ' Invoke custom method.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.TimeInTimeTimePicker_Validated(sender, e)
                    ' Handle custom method result.
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    ' A non-fatal result may still carry a message; it is shown with an OK box and
                    ' the handler goes on.
                    If _cfg.CustomMethodResult.HasMessage Then WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    ' Clears the change marker so the next Validated does nothing until the text
                    ' is edited again. If the custom method threw above, this is skipped and the
                    ' marker stays set.
                    .TimeInTimeTimePicker.ResetPrevText()
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "TimeInTimeTimePicker_Validated")
        End Try
    End Sub 'TimeInTimeTimePicker_Validated
    ''' <summary>
    ''' Same pattern as the time-in handler: the custom method runs only on changed text, an error
    ''' result aborts, a message is shown, and the change marker is reset.
    ''' </summary>
    Public Sub TimeOutTimeTimePicker_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .TimeOutTimeTimePicker.HasTextChanged Then
                    ' Invoke custom method.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.TimeOutTimeTimePicker_Validated(sender, e)
                    ' Handle custom method result.
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    .TimeOutTimeTimePicker.ResetPrevText()
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "TimeOutTimeTimePicker_Validated")
        End Try
    End Sub 'TimeOutTimeTimePicker_Validated
    ''' <summary>
    ''' Custom validation for travel hours, following the same changed-text, result and reset
    ''' sequence as the other pickers.
    ''' </summary>
    Public Sub TravelHoursTimeTimePicker_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .TravelHoursTimeTimePicker.HasTextChanged Then
                    ' Invoke custom method.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.TravelHoursTimeTimePicker_Validated(sender, e)
                    ' Handle custom method result.
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    .TravelHoursTimeTimePicker.ResetPrevText()
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "TravelHoursTimeTimePicker_Validated")
        End Try
    End Sub 'TravelHoursTimeTimePicker_Validated
    ''' <summary>
    ''' Custom validation for work hours, following the same changed-text, result and reset sequence
    ''' as the other pickers.
    ''' </summary>
    Public Sub WorkHoursTimeTimePicker_Validated(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .WorkHoursTimeTimePicker.HasTextChanged Then
                    ' Invoke custom method.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.WorkHoursTimeTimePicker_Validated(sender, e)
                    ' Handle custom method result.
                    If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
                    If _cfg.CustomMethodResult.HasMessage Then WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                    .WorkHoursTimeTimePicker.ResetPrevText()
                End If
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "WorkHoursTimeTimePicker_Validated")
        End Try
    End Sub 'WorkHoursTimeTimePicker_Validated
#End Region
#Region "_RefreshControlPermissions"
    ''' <summary>
    ''' Derives button permissions from the dirty flag, Main_IsValid and whether a TimesheetID
    ''' exists. The parameters are not read, so callers pass Nothing.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
        ' A Static local keeps its value between calls on the same instance; it starts False.
        Static prevDirtyState As Boolean
        Dim newSavePermission, newCancelPermission As WinForms.Security.PermissionType
        With _cfg.Fields
            ' Read once so every decision below uses the same dirty value.
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim dataIsValid As Boolean = True ' Assume valid
            ' Check which Controls are required and have data
            If Not Main_IsValid() Then dataIsValid = False
            ' If the dirty state has changed, remember it
            If isDirty <> prevDirtyState Then
                ' Only the remembered dirty value affects later calls. The two local permission
                ' values set here are not applied to any control.
                prevDirtyState = isDirty
                If isDirty Then
                    newSavePermission = WinForms.Security.PermissionType.ReadOnly
                    newCancelPermission = WinForms.Security.PermissionType.Disabled
                Else
                    newSavePermission = WinForms.Security.PermissionType.Enabled
                    newCancelPermission = WinForms.Security.PermissionType.Enabled
                End If
            End If
            ' If the data is dirty and valid, set the Save button as edit, otherwise disabled
            If isDirty AndAlso dataIsValid Then
                ' Save is Enabled only when the record is both dirty and passes Main_IsValid.
                ' Example: dirty with no engineer selected gives Disabled; clean with every field
                ' filled also gives Disabled.
                .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
            End If
            ' Set the Cancel button caption according to the dirty state
            If Not isDirty Then
                ' A clean record gets the button's default caption back; a dirty one is relabelled
                ' Cancel with an Alt+C mnemonic, which matches the KeyDown shortcut.
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel is always modally enabled here, whatever the dirty or valid state.
            .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
            ' If the record is a new record, set the Delete button as disabled, otherwise set it as edit
            If .TimesheetID.HasValue Then
                ' Delete needs a saved record, meaning a TimesheetID exists; a new record cannot
                ' be deleted.
                .MainDeleteButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
            End If
        End With
    End Sub 'RefreshControlPermissions
    ''' <summary>
    ''' Returns False at the first required value that is missing. All nine must be present, so the
    ''' order of checks does not change the result.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            ' If any of the required controls does not have a value, return false
            If Not .ClientID.HasValue Then Return False
            ' Pickers are checked through their nullable Value, combos through their nullable
            ' SelectedValue, and the client through the ClientID field set by the selector.
            If Not .TimeInTimeTimePicker.Value.HasValue Then Return False
            If Not .TimeOutTimeTimePicker.Value.HasValue Then Return False
            If Not .TimesheetDateDatePicker.Value.HasValue Then Return False
            If Not .TravelHoursTimeTimePicker.Value.HasValue Then Return False
            If Not .WorkHoursTimeTimePicker.Value.HasValue Then Return False
            If Not .MachineIDComboBox.SelectedValue.HasValue Then Return False
            If Not .JobIDComboBox.SelectedValue.HasValue Then Return False
            If Not .EngineerUIDComboBox.SelectedValue.HasValue Then Return False
        End With
        Return True
    End Function 'IsValid
#End Region
#Region "RefreshState"
    ''' <summary>
    ''' Builds the state only from whether a TimesheetID exists, so exactly one of the two flags is
    ''' True.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .TimesheetID.HasValue, .TimesheetID.HasValue)
        End With
    End Function 'GetState
    ''' <summary>
    ''' Recomputes the new/edit state, then resets and reapplies the state-level permissions on the
    ''' controls affected by it.
    ''' </summary>
    Public Sub RefreshState()
        ' Refresh the control permissions.
        Try
            With _cfg.Fields
            ' Refresh the current state.
            _currentState = GetState()
            ' Reset the control permissions for each control that has a State.
            .MainSaveButton.ControlPermissions.ResetState()
            ' Every control's state permission is reset before any is set, so a switch from edit
            ' back to new clears the read-only flags left by the previous state.
            .MainDeleteButton.ControlPermissions.ResetState()
            .ClientIDSelector.ControlPermissions.ResetState()
            .ClientIDSelector_Button.ControlPermissions.ResetState()
            .MachineIDComboBox.ControlPermissions.ResetState()
            .JobIDComboBox.ControlPermissions.ResetState()
            .EngineerUIDComboBox.ControlPermissions.ResetState()
                ' When editing an existing timesheet, the client, machine, job and engineer become
                ' read-only, so the record's parent links stay fixed. Times, date and hours stay
                ' editable.
                If _currentState.Edit Then .ClientIDSelector.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
                If _currentState.Edit Then .ClientIDSelector_Button.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
                If _currentState.Edit Then .EngineerUIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
                If _currentState.Edit Then .JobIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
                If _currentState.Edit Then .MachineIDComboBox.ControlPermissions.StatePermissionType = WinForms.Security.PermissionType.ReadOnly
                ' Apply the permission type to each control that has a State.
            .ClientIDSelector.ControlPermissions.ApplyPermissionType()
            ' Apply runs after all state values are set, so each control's effective permission
            ' reflects the new state in one pass.
            .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
            .MachineIDComboBox.ControlPermissions.ApplyPermissionType()
            .JobIDComboBox.ControlPermissions.ApplyPermissionType()
            .EngineerUIDComboBox.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
            .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ex As Common.Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.Editor\BusinessLogic.vb", "RefreshState")
        End Try
    End Sub 'RefreshState
#End Region
#Region "Button_Click"
    ''' <summary>
    ''' Saves through the DataBinder, then closes, reloads or resets the screen depending on the
    ''' configuration flags.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim isSaveSuccessful As Boolean = True
        Dim isValSuccessful As Boolean = True
        Dim exportSuccess As Boolean = False
        With _cfg.Fields
            ' Check that the button is enabled, otherwise quit
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Enabled Then Exit Sub
            ' Pre-Save Check
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
            ' Execute the Save.
            isSaveSuccessful = _cfg.DataBinder.Main_Save()
            ' exportSuccess only records the save result; nothing later in this method reads it.
            If isSaveSuccessful Then exportSuccess = True
                ' Close dialog or reset screen as required
                If isSaveSuccessful And isValSuccessful Then
                ' With IsCloseOnSave the dialog returns OK. Otherwise, when IsResetOnSave is
                ' False, the screen reinitialises on the just-saved TimesheetID, so a new record
                ' reopens in edit mode.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
                Else
                    If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            ' The spawn parameters are overwritten with the saved ID before
                            ' Refresh, which is how the reload finds the record.
                            _cfg.SpawnParameters.TimesheetID = .TimesheetID
                            _cfg.Refresh()
                        End If
                    End If
                End If
                ' This is checked separately from the close branch, so when IsCloseOnSave and
                ' IsResetOnSave are both True, the dialog result is set and the screen is also
                ' reset.
                If isSaveSuccessful And isValSuccessful Then
                ' A reset reinitialises without updating SpawnParameters.TimesheetID.
                If _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If
            End If
            End With 'Save
    End Sub 'MainSaveButton_Click
    ''' <summary>
    ''' Sets the Cancel result directly, with no dirty check or confirmation; unsaved edits are not
    ''' written.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Cancel the dialog.
            _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
        End With
    End Sub 'CancelButton_Click
    ''' <summary>
    ''' Asks for confirmation. Only a Yes answer followed by a successful DataBinder.Delete closes
    ''' the dialog with OK.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            ' Check for Delete.
            If WinForms.Helpers.MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = Windows.Forms.DialogResult.Yes Then
                Dim isDeleteSuccessful = False
                ' Execute the Delete.
                isDeleteSuccessful = _cfg.DataBinder.Delete()
                ' When the delete fails, the dialog stays open and no result is set.
                If isDeleteSuccessful Then _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
            End If
        End With
    End Sub 'DeleteButton_Click
#End Region
End Class
End Namespace
