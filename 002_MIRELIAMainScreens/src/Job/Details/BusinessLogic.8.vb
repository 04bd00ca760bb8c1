' Works out which job detail controls and tabs the user may edit or see, from the job's current
' state. RefreshState asks GetState for a set of boolean flags and keeps them in _currentState. It
' then runs three phases over the same controls: reset each control's permissions, mark some as
' ReadOnly or Hidden from the flags, and call ApplyPermissionType on each. The rules only ever
' assign ReadOnly or Hidden, so the reset phase has to come first for a control locked by an
' earlier state to leave that lock. Save buttons are reset and applied only for the selected tab,
' and the selected tab can change while the rules run. Any exception is passed to
' _cfg.SetAbortAndClose and then reported through MainForm.ScreenCriticalError.
Option Explicit On
Option Infer Off
Option Strict On
Imports MIRELIA.Common.Datatypes

Namespace Job.Details
  Partial Public Class BusinessLogic
#Region "State Machine And Screen Control"

    ''' <summary>
    ''' Takes no arguments and returns nothing; it reads the flags from GetState and the controls
    ''' from _cfg.Fields, and its only results are the permissions set on those controls and a
    ''' possible change of selected tab.
    ''' </summary>
    Public Sub RefreshState()

      ' The whole refresh runs in one Try, so a failure in any phase ends on the same abort path
      ' in Finally.
      Try
        'Don't refresh state when a filter is running,
        'it will only add unwanted lag.
        'State will be called again when the filter completes.
        If _cfg.IsScreenTabFilterRefreshInProgress = True Then Exit Sub

        ' _currentState is replaced on every call, so the rules below always see the flags as they
        ' are now and never those of an earlier refresh.
        With _cfg.Fields
          'Get the new state
          _currentState = GetState()

          'Reset the permissions so that a correctly determined state may be set
          .MainTab.ControlPermissions.ResetState()
          ' These lines, with the MainTab line just above, reset all seven tabs (Main, Machine,
          ' JobPmService, Installation, Demonstration, MachineIssue and Service) no matter which
          ' tab is selected.
          .MachineTab.ControlPermissions.ResetState()
          .JobPmServiceTab.ControlPermissions.ResetState()
          .InstallationTab.ControlPermissions.ResetState()
          .DemonstrationTab.ControlPermissions.ResetState()
          .MachineIssueTab.ControlPermissions.ResetState()
          .ServiceTab.ControlPermissions.ResetState()
          ' From here to the ServiceTab pair, only the selected tab takes part. The tab itself was
          ' already reset above, so what these lines add is the reset of that tab's save button.
          ' Save buttons on tabs that are not selected are not touched at all in this call.
          If .Tabs.SelectedTab = .MachineTab.Name Then .MachineTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .JobPmServiceTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .JobPmServiceSaveButton.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .InstallationTab.Name Then .InstallationTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .InstallationTab.Name Then .InstallationSaveButton.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .DemonstrationTab.Name Then .DemonstrationTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .DemonstrationTab.Name Then .DemonstrationSaveButton.ControlPermissions.ResetState()
          ' MachineIssueTab has no save button in any of the three phases, so only the tab is
          ' reset for it.
          If .Tabs.SelectedTab = .MachineIssueTab.Name Then .MachineIssueTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .ServiceTab.Name Then .ServiceTab.ControlPermissions.ResetState()
          If .Tabs.SelectedTab = .ServiceTab.Name Then .ServiceSaveButton.ControlPermissions.ResetState()

          'Just for convenience, don't allow changes to the controls
          'if the state is complete, but not saved
          ' UNLESS they are being used to reflect status of Main grid item
          .ClientOrderNumberTextBox.ControlPermissions.ResetState()
          ' The 26 controls from ClientOrderNumberTextBox above down to Service_IssueReportButton
          ' are the same ones that get rules below and are applied at the end. A control is fully
          ' handled only if it appears in all three lists.
          .IsRepairCheckBox.ControlPermissions.ResetState()
          .IsSoftwareUpgradeCheckBox.ControlPermissions.ResetState()
          .IsWarrantyCheckBox.ControlPermissions.ResetState()
          .JobDateDatePicker.ControlPermissions.ResetState()
          .NotesTextBox.ControlPermissions.ResetState()
          .COANoTextBox.ControlPermissions.ResetState()
          .LadderTextBox.ControlPermissions.ResetState()
          .MainASoftwareTextBox.ControlPermissions.ResetState()
          .MainBSoftwareTextBox.ControlPermissions.ResetState()
          .NCControlUnitTextBox.ControlPermissions.ResetState()
          .NCModelTextBox.ControlPermissions.ResetState()
          .NCSerialNoTextBox.ControlPermissions.ResetState()
          .OEMNoTextBox.ControlPermissions.ResetState()
          .CustomerRemarksTextBox.ControlPermissions.ResetState()
          .EngineerRemarksTextBox.ControlPermissions.ResetState()
          .IsMachineFullyOperationalCheckBox.ControlPermissions.ResetState()
          .IsSafetyFunctionsOperationalCheckBox.ControlPermissions.ResetState()
          .ReportIssueDateDatePicker.ControlPermissions.ResetState()
          .AcceptanceCustomerContactIDComboBox.ControlPermissions.ResetState()
          .CloseJobButton.ControlPermissions.ResetState()
          .Main_ViewTimesheetButton.ControlPermissions.ResetState()
          .Main_AddJobEngineerButton.ControlPermissions.ResetState()
          .MachineIssue_AddIssueAction_AddButton.ControlPermissions.ResetState()
          .Service_JobCompleteButton.ControlPermissions.ResetState()
          .Service_IssueReportButton.ControlPermissions.ResetState()

          ' Set the new
          If _currentState.ClosedOrComplete Then
            ' Every rule below only moves a control to ReadOnly or Hidden and never back to
            ' editable. Any one true flag is enough, and the order of the If blocks does not
            ' matter. To undo a lock, remove or narrow its rule; a later rule cannot override it.
            .ClientOrderNumberTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          ' IsRepairCheckBox and IsSoftwareUpgradeCheckBox have the same four triggers:
          ' ClosedOrComplete, InterimPmService, and the Demonstration and Installation job types.
          ' For example, an open Installation job locks both boxes even though nothing is
          ' complete. An open Service job leaves both editable unless another of those flags is
          ' set.
          If _currentState.ClosedOrComplete Then
            .IsRepairCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.InterimPmService Then
            .IsRepairCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          ' A job type flag locks these boxes even when the job is not closed or complete, so they
          ' can be read-only on a brand new Demonstration job.
          If _currentState.JobTypeID_Demonstration Then
            .IsRepairCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.JobTypeID_Installation Then
            .IsRepairCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.ClosedOrComplete Then
            .IsSoftwareUpgradeCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.InterimPmService Then
            .IsSoftwareUpgradeCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.JobTypeID_Demonstration Then
            .IsSoftwareUpgradeCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.JobTypeID_Installation Then
            .IsSoftwareUpgradeCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          ' IsWarrantyCheckBox, JobDateDatePicker and the machine detail text boxes from
          ' COANoTextBox to OEMNoTextBox each lock on ClosedOrComplete alone. No job type or
          ' engineer flag affects them.
          If _currentState.ClosedOrComplete Then
            .IsWarrantyCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.ClosedOrComplete Then
            .JobDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          ' NotesTextBox locks only on JobStatusID_Closed. In a state where ClosedOrComplete is
          ' true but JobStatusID_Closed is false, the job fields around it are read-only but the
          ' notes stay editable.
          If _currentState.JobStatusID_Closed Then
            .NotesTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.ClosedOrComplete Then
            .COANoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.ClosedOrComplete Then
            .LadderTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.ClosedOrComplete Then
            .MainASoftwareTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.ClosedOrComplete Then
            .MainBSoftwareTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.ClosedOrComplete Then
            .NCControlUnitTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.ClosedOrComplete Then
            .NCModelTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.ClosedOrComplete Then
            .NCSerialNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.ClosedOrComplete Then
            .OEMNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          ' The acceptance group is the contact combo, both remarks boxes, the two operational
          ' checkboxes and the report issue date. Each of them locks when HasNoEngineerUID or
          ' JobStatusID_Closed is true, so these fields can be filled in only once an engineer is
          ' set and until the job is closed.
          If _currentState.HasNoEngineerUID Then
            .AcceptanceCustomerContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.JobStatusID_Closed Then
            .AcceptanceCustomerContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.HasNoEngineerUID Then
            .CustomerRemarksTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.JobStatusID_Closed Then
            .CustomerRemarksTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          ' CustomerRemarksTextBox has two more triggers than the rest of the acceptance group:
          ' the Installation and Service job types. It stays editable only when all four of its
          ' flags are false, for example on a Demonstration job that has an engineer and is not
          ' closed.
          If _currentState.JobTypeID_Installation Then
            .CustomerRemarksTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.JobTypeID_Service Then
            .CustomerRemarksTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If

          ' EngineerRemarksTextBox has only the two acceptance group triggers. On a Service job it
          ' is editable while CustomerRemarksTextBox is not.
          If _currentState.HasNoEngineerUID Then
            .EngineerRemarksTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.JobStatusID_Closed Then
            .EngineerRemarksTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.HasNoEngineerUID Then
            .IsMachineFullyOperationalCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.JobStatusID_Closed Then
            .IsMachineFullyOperationalCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.HasNoEngineerUID Then
            .IsSafetyFunctionsOperationalCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.JobStatusID_Closed Then
            .IsSafetyFunctionsOperationalCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.HasNoEngineerUID Then
            .ReportIssueDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If
          If _currentState.JobStatusID_Closed Then
            .ReportIssueDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          End If

          ' Add hides all six tabs other than MainTab. No rule in this method assigns MainTab, so
          ' in the Add state it is the only tab not marked Hidden. For a job being added, the job
          ' type rules further down have nothing left to hide.
          If _currentState.Add Then
            .MachineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            ' SelectDefaultTab moves the selection off a tab that has just been marked Hidden. The
            ' line after it compares against the selection as it is after that call, so the save
            ' button is marked Hidden only if the tab is still selected at that point.
            If .Tabs.SelectedTab = .MachineTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.Add Then
            .JobPmServiceTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .JobPmServiceSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.Add Then
            .InstallationTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .InstallationTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .InstallationTab.Name Then .InstallationSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.Add Then
            .DemonstrationTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .DemonstrationTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .DemonstrationTab.Name Then .DemonstrationSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          ' MachineIssueTab has no save button, so only its tab and the selection are handled.
          If _currentState.Add Then
            .MachineIssueTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .MachineIssueTab.Name Then .Tabs.SelectDefaultTab(False)
          End If
          If _currentState.Add Then
            .ServiceTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .ServiceTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .ServiceTab.Name Then .ServiceSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          ' InterimPmService hides the Machine, Installation, Demonstration and MachineIssue tabs.
          ' JobPmService and Service are left visible if no other flag hides them.
          If _currentState.InterimPmService Then
            .MachineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .MachineTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.InterimPmService Then
            .InstallationTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .InstallationTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .InstallationTab.Name Then .InstallationSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.InterimPmService Then
            .DemonstrationTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .DemonstrationTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .DemonstrationTab.Name Then .DemonstrationSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.InterimPmService Then
            .MachineIssueTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .MachineIssueTab.Name Then .Tabs.SelectDefaultTab(False)
          End If
          ' The Demonstration type hides the Machine, JobPmService, Installation and MachineIssue
          ' tabs, leaving Main, Demonstration and Service.
          If _currentState.JobTypeID_Demonstration Then
            .MachineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .MachineTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobTypeID_Demonstration Then
            .JobPmServiceTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .JobPmServiceSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobTypeID_Demonstration Then
            .InstallationTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .InstallationTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .InstallationTab.Name Then .InstallationSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobTypeID_Demonstration Then
            .MachineIssueTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .MachineIssueTab.Name Then .Tabs.SelectDefaultTab(False)
          End If
          ' The Installation type hides the JobPmService, Demonstration and MachineIssue tabs,
          ' leaving Main, Machine, Installation and Service.
          If _currentState.JobTypeID_Installation Then
            .JobPmServiceTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .JobPmServiceSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobTypeID_Installation Then
            .DemonstrationTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .DemonstrationTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .DemonstrationTab.Name Then .DemonstrationSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobTypeID_Installation Then
            .MachineIssueTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .MachineIssueTab.Name Then .Tabs.SelectDefaultTab(False)
          End If
          ' The Service type hides the JobPmService, Installation and Demonstration tabs.
          ' MachineTab depends on the next rule.
          If _currentState.JobTypeID_Service Then
            .JobPmServiceTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .JobPmServiceSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobTypeID_Service Then
            .InstallationTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .InstallationTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .InstallationTab.Name Then .InstallationSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobTypeID_Service Then
            .DemonstrationTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .DemonstrationTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .DemonstrationTab.Name Then .DemonstrationSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          ' Example: for a Service job with ServiceNotSoftwareUpgrade true, the three tabs above
          ' and MachineTab are hidden, so Main, MachineIssue and Service remain. With that flag
          ' false, MachineTab stays visible as well. Because every rule only hides, the tabs shown
          ' are those that no true flag hides.
          If _currentState.ServiceNotSoftwareUpgrade Then
            .MachineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            If .Tabs.SelectedTab = .MachineTab.Name Then .Tabs.SelectDefaultTab(False)
            If .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          ' CloseJobButton is hidden if any of Add, JobStatusID_Assigned, JobStatusID_InProgress,
          ' JobStatusID_Unassigned or NotAdminUser is true. It shows only when all five are false:
          ' an admin user, on a saved job, whose status is none of those three.
          If _currentState.Add Then
            .CloseJobButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobStatusID_Assigned Then
            .CloseJobButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobStatusID_InProgress Then
            .CloseJobButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobStatusID_Unassigned Then
            .CloseJobButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.NotAdminUser Then
            .CloseJobButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          ' Main_ViewTimesheetButton and Main_AddJobEngineerButton share the same two triggers,
          ' Add and JobStatusID_Closed. Both show only on a saved job that is not closed.
          If _currentState.Add Then
            .Main_ViewTimesheetButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobStatusID_Closed Then
            .Main_ViewTimesheetButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.Add Then
            .Main_AddJobEngineerButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobStatusID_Closed Then
            .Main_AddJobEngineerButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          ' MachineIssue_AddIssueAction_AddButton and Service_JobCompleteButton hide on
          ' JobStatusID_Closed only. Service_IssueReportButton hides on HasNoEngineerUID only, so
          ' on a closed job with an engineer the report button can still show while the complete
          ' button is hidden.
          If _currentState.JobStatusID_Closed Then
            .MachineIssue_AddIssueAction_AddButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.JobStatusID_Closed Then
            .Service_JobCompleteButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If
          If _currentState.HasNoEngineerUID Then
            .Service_IssueReportButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
          End If

          'Apply the control permissions
          .ClientOrderNumberTextBox.ControlPermissions.ApplyPermissionType()
          ' The apply calls come after every rule, so each control is applied once with its final
          ' StatePermissionType. It is not applied once for each rule that matched it.
          .IsRepairCheckBox.ControlPermissions.ApplyPermissionType()
          .IsSoftwareUpgradeCheckBox.ControlPermissions.ApplyPermissionType()
          .IsWarrantyCheckBox.ControlPermissions.ApplyPermissionType()
          .JobDateDatePicker.ControlPermissions.ApplyPermissionType()
          .NotesTextBox.ControlPermissions.ApplyPermissionType()
          .COANoTextBox.ControlPermissions.ApplyPermissionType()
          .LadderTextBox.ControlPermissions.ApplyPermissionType()
          .MainASoftwareTextBox.ControlPermissions.ApplyPermissionType()
          .MainBSoftwareTextBox.ControlPermissions.ApplyPermissionType()
          .NCControlUnitTextBox.ControlPermissions.ApplyPermissionType()
          .NCModelTextBox.ControlPermissions.ApplyPermissionType()
          .NCSerialNoTextBox.ControlPermissions.ApplyPermissionType()
          .OEMNoTextBox.ControlPermissions.ApplyPermissionType()
          .CustomerRemarksTextBox.ControlPermissions.ApplyPermissionType()
          .EngineerRemarksTextBox.ControlPermissions.ApplyPermissionType()
          .IsMachineFullyOperationalCheckBox.ControlPermissions.ApplyPermissionType()
          .IsSafetyFunctionsOperationalCheckBox.ControlPermissions.ApplyPermissionType()
          .ReportIssueDateDatePicker.ControlPermissions.ApplyPermissionType()
          .AcceptanceCustomerContactIDComboBox.ControlPermissions.ApplyPermissionType()
          .CloseJobButton.ControlPermissions.ApplyPermissionType()
          .Main_ViewTimesheetButton.ControlPermissions.ApplyPermissionType()
          .Main_AddJobEngineerButton.ControlPermissions.ApplyPermissionType()
          .MachineIssue_AddIssueAction_AddButton.ControlPermissions.ApplyPermissionType()
          .Service_JobCompleteButton.ControlPermissions.ApplyPermissionType()
          .Service_IssueReportButton.ControlPermissions.ApplyPermissionType()
          ' All seven tabs are applied here, after the 26 controls.
          .MainTab.ControlPermissions.ApplyPermissionType()
          .MachineTab.ControlPermissions.ApplyPermissionType()
          .JobPmServiceTab.ControlPermissions.ApplyPermissionType()
          .InstallationTab.ControlPermissions.ApplyPermissionType()
          .DemonstrationTab.ControlPermissions.ApplyPermissionType()
          .MachineIssueTab.ControlPermissions.ApplyPermissionType()
          .ServiceTab.ControlPermissions.ApplyPermissionType()
          ' These checks read SelectedTab after any SelectDefaultTab calls in the rule phase, so
          ' they can pick a different tab than the reset checks at the top did. When the selection
          ' moved, the newly selected tab's save button is applied without having been reset in
          ' this call.
          If .Tabs.SelectedTab = .MachineTab.Name Then .MachineTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .JobPmServiceTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .JobPmServiceTab.Name Then .JobPmServiceSaveButton.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .InstallationTab.Name Then .InstallationTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .InstallationTab.Name Then .InstallationSaveButton.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .DemonstrationTab.Name Then .DemonstrationTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .DemonstrationTab.Name Then .DemonstrationSaveButton.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .MachineIssueTab.Name Then .MachineIssueTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .ServiceTab.Name Then .ServiceTab.ControlPermissions.ApplyPermissionType()
          If .Tabs.SelectedTab = .ServiceTab.Name Then .ServiceSaveButton.ControlPermissions.ApplyPermissionType()
        End With

      Catch dataEx As MIRELIA.Common.Structures.ScreenDataException
        ' A ScreenDataException brings its own error type, message, parameter text and user
        ' message, and each is passed on. The error type is converted with CInt to fit the integer
        ' parameter.
        _cfg.SetAbortAndClose(CInt(dataEx.ErrorType), dataEx.Message, Nothing, dataEx.ParameterText, dataEx.UserErrorMessage, Nothing)
      Catch systemEx As System.Exception
        ' Any other exception is passed as the exception object, with the fixed code 19 and no
        ' message text.
        _cfg.SetAbortAndClose(19, Nothing, systemEx, Nothing, Nothing, Nothing)
      Finally
        ' Finally runs on every path, including the early Exit Sub for a running filter and a
        ' normal finish. That means an abort already flagged on _cfg by other code is reported
        ' here as well. When an exception stops the method part way, the apply calls after that
        ' point are skipped, so some controls stay reset but never applied.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg, Nothing)
        End If
      End Try

    End Sub

#End Region

  End Class

End Namespace
