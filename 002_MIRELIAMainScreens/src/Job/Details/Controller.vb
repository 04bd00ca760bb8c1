' Connects the job details screen's control events, taken from the configuration's Fields, to
' matching handler methods on the configuration's BusinessLogic object, all inside one
' constructor. Control events go straight from the Fields controls to BusinessLogic methods. The
' controller keeps no reference of its own, so once it is constructed it plays no further part.
' Each delegate created here holds the BusinessLogic instance, so that instance stays reachable
' for as long as the controls do. Building a second Controller over the same configuration
' subscribes every handler again, and each event would then reach its handler once per instance.
Namespace Job.Details
Public Class Controller

  ''' <summary>
  ''' Build this only after config.Fields and config.BusinessLogic are set, because each statement
  ''' reads them at once. If either is Nothing, a NullReferenceException is thrown part way through,
  ''' leaving the earlier handlers attached and the later ones missing.
  ''' </summary>
  Public Sub New(config As Configuration)

    With config

      ' TabChanged is wired first, but statement order here matters only for handlers that share
      ' one event. Separate events fire regardless of when they were subscribed.
      AddHandler .Fields.Tabs.TabChanged,
        AddressOf .BusinessLogic.TabChanged

      AddHandler .Fields.MainSaveButton.Click,
        AddressOf .BusinessLogic.MainSaveButton_Click
      ' Each save button has its own handler, but all six cancel buttons (main, machine, PM
      ' service, installation, demonstration, service) share CancelButton_Click, so a change there
      ' affects the cancel on every tab.
      AddHandler .Fields.MainCancelButton.Click,
        AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.MachineSaveButton.Click,
        AddressOf .BusinessLogic.MachineSaveButton_Click
      AddHandler .Fields.MachineCancelButton.Click,
        AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.JobPmServiceSaveButton.Click,
        AddressOf .BusinessLogic.JobPmServiceSaveButton_Click
      AddHandler .Fields.JobPmServiceCancelButton.Click,
        AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.InstallationSaveButton.Click,
        AddressOf .BusinessLogic.InstallationSaveButton_Click
      AddHandler .Fields.InstallationCancelButton.Click,
        AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.DemonstrationSaveButton.Click,
        AddressOf .BusinessLogic.DemonstrationSaveButton_Click
      AddHandler .Fields.DemonstrationCancelButton.Click,
        AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.ServiceSaveButton.Click,
        AddressOf .BusinessLogic.ServiceSaveButton_Click
      AddHandler .Fields.ServiceCancelButton.Click,
        AddressOf .BusinessLogic.CancelButton_Click

      ' Each standalone action button maps to a handler of its own, and none of these handlers is
      ' shared with another control.
      AddHandler .Fields.CloseJobButton.Click,
        AddressOf .BusinessLogic.CloseJobButton_Click
      ' Visual Basic resolves names without regard to case, so these upper-case handler names bind
      ' to the BusinessLogic methods whatever their declared casing. A rename must keep the
      ' spelling, but the case does not matter.
      AddHandler .Fields.Main_ViewTimesheetButton.Click,
        AddressOf .BusinessLogic.MAIN_VIEWTIMESHEETBUTTON_Click
      AddHandler .Fields.Main_AddJobEngineerButton.Click,
        AddressOf .BusinessLogic.MAIN_ADDJOBENGINEERBUTTON_Click
      AddHandler .Fields.MachineIssue_AddIssueAction_AddButton.Click,
        AddressOf .BusinessLogic.MACHINEISSUE_ADDISSUEACTION_ADDBUTTON_Click
      AddHandler .Fields.Service_JobCompleteButton.Click,
        AddressOf .BusinessLogic.Service_JobCompleteButton_Click
      AddHandler .Fields.Service_IssueReportButton.Click,
        AddressOf .BusinessLogic.Service_IssueReportButton_Click

      ' Only the timesheet summary grid subscribes all five of ButtonClick, GridChanged, Leave,
      ' RowClick and RowDoubleClick. Grids not given an event here raise it with no subscriber
      ' from this class.
      AddHandler .Fields.TimesheetSummaryGrid.ButtonClick,
        AddressOf .BusinessLogic.TimesheetSummaryGrid_ButtonClick
      AddHandler .Fields.TimesheetSummaryGrid.GridChanged,
        AddressOf .BusinessLogic.TimesheetSummaryGrid_GridChanged
      AddHandler .Fields.TimesheetSummaryGrid.Leave,
        AddressOf .BusinessLogic.TimesheetSummaryGrid_Leave
      AddHandler .Fields.TimesheetSummaryGrid.RowClick,
        AddressOf .BusinessLogic.TimesheetSummaryGrid_RowClick
      AddHandler .Fields.TimesheetSummaryGrid.RowDoubleClick,
        AddressOf .BusinessLogic.TimesheetSummaryGrid_RowDoubleClick

      ' The PM service, checked items, lathe and machining centre grids all get the same three
      ' events, GridChanged, Leave and RowClick, with no ButtonClick.
      AddHandler .Fields.JobPmServiceGrid.GridChanged,
        AddressOf .BusinessLogic.JobPmServiceGrid_GridChanged
      AddHandler .Fields.JobPmServiceGrid.Leave,
        AddressOf .BusinessLogic.JobPmServiceGrid_Leave
      AddHandler .Fields.JobPmServiceGrid.RowClick,
        AddressOf .BusinessLogic.JobPmServiceGrid_RowClick

      AddHandler .Fields.JobCheckList_ItemsCheckedGrid.GridChanged,
        AddressOf .BusinessLogic.JobCheckList_ItemsCheckedGrid_GridChanged
      AddHandler .Fields.JobCheckList_ItemsCheckedGrid.Leave,
        AddressOf .BusinessLogic.JobCheckList_ItemsCheckedGrid_Leave
      AddHandler .Fields.JobCheckList_ItemsCheckedGrid.RowClick,
        AddressOf .BusinessLogic.JobCheckList_ItemsCheckedGrid_RowClick

      AddHandler .Fields.MachineInstallation_LatheGrid.GridChanged,
        AddressOf .BusinessLogic.MachineInstallation_LatheGrid_GridChanged
      AddHandler .Fields.MachineInstallation_LatheGrid.Leave,
        AddressOf .BusinessLogic.MachineInstallation_LatheGrid_Leave
      AddHandler .Fields.MachineInstallation_LatheGrid.RowClick,
        AddressOf .BusinessLogic.MachineInstallation_LatheGrid_RowClick

      AddHandler .Fields.MachineInstallation_MachiningCentreGrid.GridChanged,
        AddressOf .BusinessLogic.MachineInstallation_MachiningCentreGrid_GridChanged
      AddHandler .Fields.MachineInstallation_MachiningCentreGrid.Leave,
        AddressOf .BusinessLogic.MachineInstallation_MachiningCentreGrid_Leave
      AddHandler .Fields.MachineInstallation_MachiningCentreGrid.RowClick,
        AddressOf .BusinessLogic.MachineInstallation_MachiningCentreGrid_RowClick

      ' Only this grid and JobOperatorGrid also subscribe CellEditorInitialised, which gives each
      ' of them five handlers.
      AddHandler .Fields.AdditionalDemoItemGrid.ButtonClick,
        AddressOf .BusinessLogic.AdditionalDemoItemGrid_ButtonClick
      AddHandler .Fields.AdditionalDemoItemGrid.GridChanged,
        AddressOf .BusinessLogic.AdditionalDemoItemGrid_GridChanged
      AddHandler .Fields.AdditionalDemoItemGrid.Leave,
        AddressOf .BusinessLogic.AdditionalDemoItemGrid_Leave
      AddHandler .Fields.AdditionalDemoItemGrid.CellEditorInitialised,
        AddressOf .BusinessLogic.AdditionalDemoItemGrid_CellEditorInitialised
      AddHandler .Fields.AdditionalDemoItemGrid.RowClick,
        AddressOf .BusinessLogic.AdditionalDemoItemGrid_RowClick

      AddHandler .Fields.JobCheckList_ItemsDemonstratedGrid.ButtonClick,
        AddressOf .BusinessLogic.JobCheckList_ItemsDemonstratedGrid_ButtonClick
      AddHandler .Fields.JobCheckList_ItemsDemonstratedGrid.GridChanged,
        AddressOf .BusinessLogic.JobCheckList_ItemsDemonstratedGrid_GridChanged
      AddHandler .Fields.JobCheckList_ItemsDemonstratedGrid.Leave,
        AddressOf .BusinessLogic.JobCheckList_ItemsDemonstratedGrid_Leave
      AddHandler .Fields.JobCheckList_ItemsDemonstratedGrid.RowClick,
        AddressOf .BusinessLogic.JobCheckList_ItemsDemonstratedGrid_RowClick

      AddHandler .Fields.JobOperatorGrid.ButtonClick,
        AddressOf .BusinessLogic.JobOperatorGrid_ButtonClick
      AddHandler .Fields.JobOperatorGrid.GridChanged,
        AddressOf .BusinessLogic.JobOperatorGrid_GridChanged
      AddHandler .Fields.JobOperatorGrid.Leave,
        AddressOf .BusinessLogic.JobOperatorGrid_Leave
      AddHandler .Fields.JobOperatorGrid.CellEditorInitialised,
        AddressOf .BusinessLogic.JobOperatorGrid_CellEditorInitialised
      AddHandler .Fields.JobOperatorGrid.RowClick,
        AddressOf .BusinessLogic.JobOperatorGrid_RowClick

      ' MachineIssueGrid is wired only for ButtonClick and RowDoubleClick. Edits in it trigger no
      ' GridChanged or Leave handling from this class.
      AddHandler .Fields.MachineIssueGrid.ButtonClick,
        AddressOf .BusinessLogic.MachineIssueGrid_ButtonClick
      AddHandler .Fields.MachineIssueGrid.RowDoubleClick,
        AddressOf .BusinessLogic.MachineIssueGrid_RowDoubleClick

      ' Both filter combo boxes react to SelectedValueChanged, so their handlers run on a change
      ' of the selected value rather than on typed text.
      AddHandler .Fields.JobPmService_PMSectionIDFilterComboBox.SelectedValueChanged,
        AddressOf .BusinessLogic.JobPmService_PMSectionIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.Service_JobEngineerIDFilterComboBox.SelectedValueChanged,
        AddressOf .BusinessLogic.Service_JobEngineerIDFilterComboBox_SelectedValueChanged

      ' Text boxes use TextChanged, which fires on every change of text, whether typed or set from
      ' code. The handlers below can therefore run many times during one edit, and also while the
      ' screen fills its fields.
      AddHandler .Fields.ClientOrderNumberTextBox.TextChanged,
        AddressOf .BusinessLogic.ClientOrderNumberTextBox_TextChanged

      ' The job flag check boxes each have their own ToggleStateChanged handler, so changing one
      ' flag reaches only its matching method.
      AddHandler .Fields.IsRepairCheckBox.ToggleStateChanged,
        AddressOf .BusinessLogic.IsRepairCheckBox_ToggleStateChanged
      AddHandler .Fields.IsSoftwareUpgradeCheckBox.ToggleStateChanged,
        AddressOf .BusinessLogic.IsSoftwareUpgradeCheckBox_ToggleStateChanged
      AddHandler .Fields.IsWarrantyCheckBox.ToggleStateChanged,
        AddressOf .BusinessLogic.IsWarrantyCheckBox_ToggleStateChanged

      ' The job date has two handlers. ValueChanged runs on every change, while Validated runs
      ' only after the control loses focus and its validation is not cancelled, which makes it the
      ' place for work that should wait until the edit is finished.
      AddHandler .Fields.JobDateDatePicker.ValueChanged,
        AddressOf .BusinessLogic.JobDateDatePicker_ValueChanged
      AddHandler .Fields.JobDateDatePicker.Validated,
        AddressOf .BusinessLogic.JobDateDatePicker_Validated

      AddHandler .Fields.NotesTextBox.TextChanged,
        AddressOf .BusinessLogic.NotesTextBox_TextChanged
      AddHandler .Fields.COANoTextBox.TextChanged,
        AddressOf .BusinessLogic.COANoTextBox_TextChanged
      AddHandler .Fields.LadderTextBox.TextChanged,
        AddressOf .BusinessLogic.LadderTextBox_TextChanged
      AddHandler .Fields.MainASoftwareTextBox.TextChanged,
        AddressOf .BusinessLogic.MainASoftwareTextBox_TextChanged
      AddHandler .Fields.MainBSoftwareTextBox.TextChanged,
        AddressOf .BusinessLogic.MainBSoftwareTextBox_TextChanged
      AddHandler .Fields.NCControlUnitTextBox.TextChanged,
        AddressOf .BusinessLogic.NCControlUnitTextBox_TextChanged
      AddHandler .Fields.NCModelTextBox.TextChanged,
        AddressOf .BusinessLogic.NCModelTextBox_TextChanged
      AddHandler .Fields.NCSerialNoTextBox.TextChanged,
        AddressOf .BusinessLogic.NCSerialNoTextBox_TextChanged
      AddHandler .Fields.OEMNoTextBox.TextChanged,
        AddressOf .BusinessLogic.OEMNoTextBox_TextChanged

      ' The acceptance fields follow the same one-handler-per-control pattern: the remark text
      ' boxes, the two operational check boxes and the report issue date.
      AddHandler .Fields.CustomerRemarksTextBox.TextChanged,
        AddressOf .BusinessLogic.CustomerRemarksTextBox_TextChanged
      AddHandler .Fields.EngineerRemarksTextBox.TextChanged,
        AddressOf .BusinessLogic.EngineerRemarksTextBox_TextChanged
      AddHandler .Fields.IsMachineFullyOperationalCheckBox.ToggleStateChanged,
        AddressOf .BusinessLogic.IsMachineFullyOperationalCheckBox_ToggleStateChanged
      AddHandler .Fields.IsSafetyFunctionsOperationalCheckBox.ToggleStateChanged,
        AddressOf .BusinessLogic.IsSafetyFunctionsOperationalCheckBox_ToggleStateChanged
      AddHandler .Fields.ReportIssueDateDatePicker.ValueChanged,
        AddressOf .BusinessLogic.ReportIssueDateDatePicker_ValueChanged

      ' The customer contact choice is wired like the filter combo boxes, reacting only when the
      ' selected value changes.
      AddHandler .Fields.AcceptanceCustomerContactIDComboBox.SelectedValueChanged,
        AddressOf .BusinessLogic.AcceptanceCustomerContactIDComboBox_SelectedValueChanged

    End With

  End Sub

End Class
End Namespace
