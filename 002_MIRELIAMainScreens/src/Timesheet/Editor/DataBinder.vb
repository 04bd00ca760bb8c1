' Loads one timesheet record into an editor screen's controls and writes the user's edits back
' through save and delete calls. The record key, the field values and the controls all live in the
' configuration's Fields, and fetched rows are kept in SCREENDATA. RefreshControls calls
' LoadScreenData first, so the cached record exists before any control reads from it. It then
' fills the lists in a chain: client, then machine, then job, then engineer. Each list is only
' loaded when the selection before it is known. After a successful Main_Save, TimesheetID holds
' the key returned by the save, so the next refresh reloads that row.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Bases.EditorScreen
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Extensions
Imports MIRELIA.Common.Helpers

Namespace Timesheet.Editor
    Public Class DataBinder

#Region "Class fields"
        ''' <summary>
        ''' Holds the screen's fields, spawn parameters and state flags, and every method here reads
        ''' and writes through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared by the constructor, at the end of a normal RefreshControls and after a
        ''' successful save; nothing in this class sets it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False
#End Region

#Region "Class constructors"
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
            Me.ISDIRTY = False
        End Sub
#End Region

#Region "Private Methods"

#Region "Screen data"
        ''' <summary>
        ''' Fetches the timesheet row for the current TimesheetID. It throws ScreenDataException
        ''' when the call fails, or in its second form when the result is not exactly one row. With
        ''' no ID the cached item is cleared, which is why each read in RefreshControls checks
        ''' TimesheetID first.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .TimesheetID IsNot Nothing Then
                    Dim Item As CacheItem = APSV.DataLayer.Timesheet.Get(Nothing, Nothing, .TimesheetID)
                    If Not Item.Success Then Throw New Common.Structures.ScreenDataException(Item)
                    If Not Item.IsSingleRow Then Throw New Common.Structures.ScreenDataException(Item, True)
                    SCREENDATA.CacheItem = Item
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub
#End Region

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Works on two cases. For an existing record (TimesheetID set), each value comes from the
        ''' cached row. For a new record on the first load (not initialised), values come from the
        ''' spawn parameters or defaults. On a later refresh of a new record, values the user
        ''' already entered stay as they are.
        ''' </summary>
        Public Sub RefreshControls()
            With _cfg.Fields
                ' Handlers stay silent while values are loaded, so loading does not run user-edit
                ' logic. Every exit, thrown or not, turns this back on.
                WFSV.IsSuppressEvents = True
                Try

                ' We clear the controls
                If Not _cfg.IsInitialised Then

                    ' On the first load, every value and control is wiped before the record key is
                    ' taken from the spawn parameters.
                    .TimeIn = Nothing
                    .TimeOut = Nothing
                    .TimesheetID = Nothing
                    .TravelHours = Nothing
                    .WorkHours = Nothing
                    .ClientID = Nothing

                    .TimeInTimeTimePicker.Value = Nothing
                    .TimeOutTimeTimePicker.Value = Nothing
                    .TimesheetDateDatePicker.Value = Nothing
                    .TravelHoursTimeTimePicker.Value = Nothing
                    .WorkHoursTimeTimePicker.Value = Nothing


                    .MachineIDComboBox.SelectedValue = Nothing
                    .JobIDComboBox.SelectedValue = Nothing

                    .EngineerUIDComboBox.SelectedValue = Nothing



                    'We're creating a new screen, make sure there's a primary key
                    .TimesheetID = _cfg.SpawnParameters.TimesheetID
                End If

                ' We populate the screen data
                LoadScreenData()

                ' Returns before IsDirty is reset, so an aborted load leaves the flag as it was;
                ' the Finally block still runs on this exit.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' These four values are only read for an existing record; on a new record they
                ' keep their current contents, which are empty after the first-load reset.
                If .TimesheetID IsNot Nothing Then .TimeIn = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.Timesheet.Fields.TIMEIN)
                If .TimesheetID IsNot Nothing Then .TimeOut = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.Timesheet.Fields.TIMEOUT)
                If .TimesheetID IsNot Nothing Then .TravelHours = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.Timesheet.Fields.TRAVELHOURS)
                If .TimesheetID IsNot Nothing Then .WorkHours = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.Timesheet.Fields.WORKHOURS)

                ' ClientID is needed before the display name and the machine list can be resolved,
                ' so it is set here, ahead of the pickers and combo boxes.
                If .TimesheetID IsNot Nothing Then
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Timesheet.Fields.CLIENTID)
                ElseIf Not _cfg.IsInitialised Then
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If
                ClientIDSelector_SetDisplayValue()

                If .TimesheetID IsNot Nothing Then .TimeInTimeTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of TimeSpan?)(Silos.Timesheet.Fields.TIMEINTIME)
                ' For a new record whose picker already holds a value, the custom validated
                ' handler is called directly rather than through the control's event, and any
                ' message it returns is shown.
                If .TimesheetID Is Nothing AndAlso .TimeInTimeTimePicker.Value IsNot Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.TimeInTimeTimePicker_Validated(.TimeInTimeTimePicker, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If

                If .TimesheetID IsNot Nothing Then .TimeOutTimeTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of TimeSpan?)(Silos.Timesheet.Fields.TIMEOUTTIME)
                If .TimesheetID Is Nothing AndAlso .TimeOutTimeTimePicker.Value IsNot Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.TimeOutTimeTimePicker_Validated(.TimeOutTimeTimePicker, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If

                If .TimesheetID IsNot Nothing Then .TimesheetDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.Timesheet.Fields.TIMESHEETDATE)
                ' A new record opened for the first time defaults its date to the system date.
                If .TimesheetID Is Nothing AndAlso Not _cfg.IsInitialised Then .TimesheetDateDatePicker.Value = APSV.SysDate

                If .TimesheetID IsNot Nothing Then .TravelHoursTimeTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of TimeSpan?)(Silos.Timesheet.Fields.TRAVELHOURSTIME)
                If .TimesheetID Is Nothing AndAlso .TravelHoursTimeTimePicker.Value IsNot Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.TravelHoursTimeTimePicker_Validated(.TravelHoursTimeTimePicker, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If

                If .TimesheetID IsNot Nothing Then .WorkHoursTimeTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of TimeSpan?)(Silos.Timesheet.Fields.WORKHOURSTIME)
                If .TimesheetID Is Nothing AndAlso .WorkHoursTimeTimePicker.Value IsNot Nothing Then
                    _cfg.CustomMethodResult = _cfg.CustomMethods.WorkHoursTimeTimePicker_Validated(.WorkHoursTimeTimePicker, Nothing)
                    If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
                End If

                ' The machine list is only loaded for a known client; otherwise the box is made
                ' read-only. For example, ClientID 5 with no MachineID in the spawn parameters
                ' loads client 5's machines, leaves the machine unselected, and the job and
                ' engineer boxes below both become read-only.
                If .ClientID IsNot Nothing Then
                        .MachineIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

                        SCREENDATA.MachineIDComboBox_CACHEItem = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, False, Nothing, Nothing)
                        If Not SCREENDATA.MachineIDComboBox_CACHEItem.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.MachineIDComboBox_CACHEItem)
                        .MachineIDComboBox.Initialize(SCREENDATA.MachineIDComboBox_CACHEItem.Data, Silos.Machine_SimpleList.Fields.MACHINEID, Silos.Machine_SimpleList.Fields.MACHINEFULLNAME)
                     
                Else
                        .MachineIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                End If

                If .TimesheetID IsNot Nothing Then
                        ' The selection is applied after the list above is initialised, so it is
                        ' matched against the freshly loaded items.
                        .MachineIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Timesheet.Fields.MACHINEID)
                ElseIf Not _cfg.IsInitialised Then
                        .MachineIDComboBox.SelectedValue = _cfg.SpawnParameters.MachineID
                End If

                ' The job list depends on both the client and the selected machine, and is fetched
                ' filtered by both.
                If .ClientID IsNot Nothing And .MachineIDComboBox.SelectedValue IsNot Nothing Then
                        .JobIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

                        SCREENDATA.JobIDComboBox_CACHEItem = APSV.DataLayer.Job_SimpleList.Get(.ClientID, False, .MachineIDComboBox.SelectedValue)
                        If Not SCREENDATA.JobIDComboBox_CACHEItem.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.JobIDComboBox_CACHEItem)
                        .JobIDComboBox.Initialize(SCREENDATA.JobIDComboBox_CACHEItem.Data, Silos.Job_SimpleList.Fields.JOBID, Silos.Job_SimpleList.Fields.FULLJOBNUMBER)
                     
                Else
                        .JobIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                End If

                If .TimesheetID IsNot Nothing Then
                        .JobIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Timesheet.Fields.JOBID)
                ElseIf Not _cfg.IsInitialised Then
                        .JobIDComboBox.SelectedValue = _cfg.SpawnParameters.JobID
                End If

                ' Engineers are loaded for the selected job alone; with no job chosen the box
                ' becomes read-only.
                If .JobIDComboBox.SelectedValue IsNot Nothing Then
                        .EngineerUIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

                        SCREENDATA.EngineerUIDComboBox_CACHEItem = APSV.DataLayer.JobEngineer.Get(Nothing, .JobIDComboBox.SelectedValue)
                        If Not SCREENDATA.EngineerUIDComboBox_CACHEItem.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.EngineerUIDComboBox_CACHEItem)
                        .EngineerUIDComboBox.Initialize(SCREENDATA.EngineerUIDComboBox_CACHEItem.Data, Silos.JobEngineer.Fields.ENGINEERUID, Silos.JobEngineer.Fields.ENGINEERUSERDISPLAYNAME)
                     
                Else
                        .EngineerUIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                End If

                If .TimesheetID IsNot Nothing Then
                        .EngineerUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Timesheet.Fields.ENGINEERUID)
                ElseIf Not _cfg.IsInitialised Then
                        .EngineerUIDComboBox.SelectedValue = _cfg.SpawnParameters.EngineerUID
                End If


                Finally
                    ' Runs on every exit from the Try, including the exceptions thrown by failed
                    ' lookups, so suppression never stays on.
                    WFSV.IsSuppressEvents = False
                End Try
                ' Marks the freshly loaded values as unchanged; this line is skipped when an
                ' exception propagates or the abort path exits early.
                IsDirty = False
            End With
        End Sub


#Region "Set initial control values"
        ''' <summary>
        ''' Takes the value that RefreshControls placed in the date picker and records it as that
        ''' control's InitialValue; no other control is recorded here.
        ''' </summary>
        Public Sub SetControlInitialValues()
            With _cfg.Fields
                .TimesheetDateDatePicker.InitialValue = .TimesheetDateDatePicker.Value
            End With
        End Sub
#End Region

#Region "ClientID selection methods"
        ''' <summary>
        ''' Looks up the client by ID and shows the CLIENTNAME from the first row it returns. A null
        ''' ID or an empty result blanks the selector, and a failed lookup throws
        ''' ScreenDataException.
        ''' </summary>
        Public Sub ClientIDSelector_SetDisplayValue()
            With _cfg.Fields
                If .ClientID Is Nothing Then
                    .ClientIDSelector.Value = Nothing
                Else
                    Dim clientResult = APSV.DataLayer.Client_Search.Get(Nothing, .ClientID)
                    If Not clientResult.Success Then Throw New Common.Structures.ScreenDataException(clientResult)
                    Dim Dt As DataTable = clientResult.Data
                    If GeneralHelpers.IsNotEmpty(Dt) Then
                        .ClientIDSelector.Value = Dt.Rows(0).Field(Of String)(Silos.Client_Search.Fields.CLIENTNAME).ToString()
                    Else
                        .ClientIDSelector.Value = Nothing
                    End If
                End If
            End With
        End Sub
#End Region

#Region "Pre save"
        ''' <summary>
        ''' Shows any collected messages joined by line breaks and returns True only when the list
        ''' is empty. No checks here add entries, so the list stays empty and the function returns
        ''' True.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                Dim ErrorMessages As New List(Of String)

                If ErrorMessages.Count > 0 Then Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, ErrorMessages))
                Return ErrorMessages.Count = 0
            End With
        End Function
#End Region

#Region "Save"
        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' The times and hours are sent from the Fields values, not from the time pickers;
                ' engineer, job and date are taken from the controls.
                Dim R As ProcResult = APSV.DataLayer.Timesheet.Save( .EngineerUIDComboBox.SelectedValue,  .JobIDComboBox.SelectedValue,  .TimeIn, .TimeOut, .TimesheetDateDatePicker.Value, .TimesheetID, .TravelHours, .WorkHours)
                If R.Success Then
                    ' Storing the returned key turns a new record into an existing one, so later
                    ' saves and refreshes target the same row.
                    .TimesheetID = R.ReturnValue
                    IsDirty = False
                Else
                    ' Only failures that are not validation failures are logged, but the user sees
                    ' the error message in both cases.
                    If R.IsNotValidation Then MainForm.LogScreenProcResultError(R)
                    Helpers.MessageBoxHelper.ShowOK(R.UserErrorMessage)
                End If
                ' Copied whether or not the save succeeded, so callers can inspect it after a
                ' failure.
                _cfg.HasRowVersionValidation = R.HasRowVersionValidation
                Return R.Success
            End With
        End Function
#End Region

#Region "Delete"
        ''' <summary>
        ''' Deletes by the current TimesheetID and reports failure the same way as Main_Save: it
        ''' logs non-validation errors, shows the user message and returns False.
        ''' </summary>
        Public Function Delete() As Boolean
            Dim R As ProcResult = APSV.DataLayer.Timesheet.Delete(_cfg.Fields.TimesheetID)
            If R.Success Then Return True
            If R.IsNotValidation Then MainForm.LogScreenProcResultError(R)
            Helpers.MessageBoxHelper.ShowOK(R.UserErrorMessage)
            Return False
        End Function
#End Region

#End Region

    End Class
End Namespace
