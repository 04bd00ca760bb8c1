Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Silos

Namespace Job.Details

    Partial Public Class Fields

        ''' <summary>
        ''' Builds every control the View lays out, with its caption and permissions, the grids with
        ''' their columns, and the tab strip. All inputs, buttons and grids are in the "Jobs" group;
        ''' values shown but never edited here are ReadOnly.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            ' _cfg is stored first because the final statement, Tabs.UseCustomKeyHandlers, passes
            ' it on after every control below has been built.
            _cfg = configuration

            ' Header
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Service Call Details"}
            ' The subtitle gets a 12-point font and yellow colour but, unlike the fixed title
            ' above it, no Caption.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
            ' The caption is joined once, here, as DisplayName, " - ", then UserRole from
            ' WFSV.CurrentUser. A user shown as "Admin" with role "Manager" reads "Admin -
            ' Manager". Nothing in this constructor refreshes it later. Neither this label nor the
            ' two header labels above get a security group, unlike every other control here.
            HeaderPanelUserInfoLabel = New Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = StyleHelper.GetFont(8.25), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

            ' Tabs: each Name is the key View.AddTabToTabDock and the tab selection use
            MainTab = New Tab With {.Name = "Main", .Caption = "Main"}
            ' Tabs, like the inputs, buttons, grids and labels below, take the "Jobs" security
            ' group. A tab added to the strip needs the same assignment to match its neighbours.
            MainTab.ControlPermissions.SecurityGroup = "Jobs"
            ' For most tabs the Name and the Caption are the same string, so they are easy to
            ' confuse. Code that finds a tab must use the Name.
            MachineTab = New Tab With {.Name = "Machine", .Caption = "Machine"}
            MachineTab.ControlPermissions.SecurityGroup = "Jobs"
            ' Name and Caption differ here: the Name is "JobPmService" and the caption is "PM
            ' Service". Searching for the caption text will not find code that refers to this tab.
            JobPmServiceTab = New Tab With {.Name = "JobPmService", .Caption = "PM Service"}
            JobPmServiceTab.ControlPermissions.SecurityGroup = "Jobs"
            ' Installation and Demonstration tabs each hold their own check-list grid built
            ' further down, with the same columns but different captions.
            InstallationTab = New Tab With {.Name = "Installation", .Caption = "Installation"}
            InstallationTab.ControlPermissions.SecurityGroup = "Jobs"
            DemonstrationTab = New Tab With {.Name = "Demonstration", .Caption = "Demonstration"}
            DemonstrationTab.ControlPermissions.SecurityGroup = "Jobs"
            ' Name and Caption differ here too: code refers to "MachineIssue", while users see
            ' "Issues and Actions".
            MachineIssueTab = New Tab With {.Name = "MachineIssue", .Caption = "Issues and Actions"}
            MachineIssueTab.ControlPermissions.SecurityGroup = "Jobs"
            ' ServiceTab is the last of the seven tabs and is listed last in the TabStrip below.
            ServiceTab = New Tab With {.Name = "Service", .Caption = "Service"}
            ServiceTab.ControlPermissions.SecurityGroup = "Jobs"

            ' Save and Cancel of each tab; the cancel buttons are named "CancelButton" for IsCancelButtonActive
            MainSaveButton = New Button With {.Name = "MainSaveButton", .Caption = "&Save", .Height = 29, .IsDataAction = True}
            MainSaveButton.ControlPermissions.SecurityGroup = "Jobs"
            ' All seven cancel buttons share the Name "CancelButton", so the Name does not say
            ' which tab a cancel button belongs to. Only the field that holds it does.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            MainCancelButton.ControlPermissions.SecurityGroup = "Jobs"
            ' Same save and cancel pair as the Main tab, with 29-pixel height and the same
            ' captions. Only the save button's Name changes.
            MachineSaveButton = New Button With {.Name = "MachineSaveButton", .Caption = "&Save", .Height = 29, .IsDataAction = True}
            MachineSaveButton.ControlPermissions.SecurityGroup = "Jobs"
            MachineCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            MachineCancelButton.ControlPermissions.SecurityGroup = "Jobs"
            ' The PM service pair keeps the tab's Name prefix "JobPmService", not its "PM Service"
            ' caption.
            JobPmServiceSaveButton = New Button With {.Name = "JobPmServiceSaveButton", .Caption = "&Save", .Height = 29, .IsDataAction = True}
            JobPmServiceSaveButton.ControlPermissions.SecurityGroup = "Jobs"
            JobPmServiceCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            JobPmServiceCancelButton.ControlPermissions.SecurityGroup = "Jobs"
            ' Installation tab pair. As with the other tabs, the cancel button reuses the shared
            ' Name.
            InstallationSaveButton = New Button With {.Name = "InstallationSaveButton", .Caption = "&Save", .Height = 29, .IsDataAction = True}
            InstallationSaveButton.ControlPermissions.SecurityGroup = "Jobs"
            InstallationCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            InstallationCancelButton.ControlPermissions.SecurityGroup = "Jobs"
            ' Demonstration tab pair, built the same way.
            DemonstrationSaveButton = New Button With {.Name = "DemonstrationSaveButton", .Caption = "&Save", .Height = 29, .IsDataAction = True}
            DemonstrationSaveButton.ControlPermissions.SecurityGroup = "Jobs"
            DemonstrationCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            DemonstrationCancelButton.ControlPermissions.SecurityGroup = "Jobs"
            ' Service tab pair, the last of the seven.
            ServiceSaveButton = New Button With {.Name = "ServiceSaveButton", .Caption = "&Save", .Height = 29, .IsDataAction = True}
            ServiceSaveButton.ControlPermissions.SecurityGroup = "Jobs"
            ServiceCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
            ServiceCancelButton.ControlPermissions.SecurityGroup = "Jobs"

            ' Other buttons; BusinessLogic switches the close and complete captions with the job status
            CloseJobButton = New Button With {.Name = "CloseJobButton", .Caption = "Close Service Call", .Height = 29, .IsDataAction = True}
            CloseJobButton.ControlPermissions.SecurityGroup = "Jobs"
            ' View Timesheet sets no IsDataAction, unlike the save buttons.
            Main_ViewTimesheetButton = New Button With {.Name = "Main_ViewTimesheetButton", .Caption = "View &Timesheet", .Height = 29}
            Main_ViewTimesheetButton.ControlPermissions.SecurityGroup = "Jobs"
            ' Add Engineer is a data action placed on the Main tab, next to the timesheet summary
            ' grid it relates to by name.
            Main_AddJobEngineerButton = New Button With {.Name = "Main_AddJobEngineerButton", .Caption = "Add &Engineer", .Height = 29, .IsDataAction = True}
            Main_AddJobEngineerButton.ControlPermissions.SecurityGroup = "Jobs"
            ' The issue grid's drop-down below also has an "Add Action" item, named
            ' MACHINEISSUEGRID_ADDISSUEACTION_ADDBUTTON. The two names differ, so this button and
            ' that menu item are separate controls that share a caption.
            MachineIssue_AddIssueAction_AddButton = New Button With {.Name = "MachineIssue_AddIssueAction_AddButton", .Caption = "&Add Action", .Height = 29, .IsDataAction = True}
            MachineIssue_AddIssueAction_AddButton.ControlPermissions.SecurityGroup = "Jobs"
            ' Starts with the caption "Complete". Like the close button it is a data action.
            Service_JobCompleteButton = New Button With {.Name = "Service_JobCompleteButton", .Caption = "Complete", .Height = 29, .IsDataAction = True}
            Service_JobCompleteButton.ControlPermissions.SecurityGroup = "Jobs"
            ' Issue Report is not marked IsDataAction.
            Service_IssueReportButton = New Button With {.Name = "Service_IssueReportButton", .Caption = "&Issue Report", .Height = 29}
            Service_IssueReportButton.ControlPermissions.SecurityGroup = "Jobs"

            ' Tab filters
            JobPmService_PMSectionIDFilterComboBox = New ComboBox With {.Name = "JobPmService_PMSectionIDFilterComboBox", .IsFilter = True, .Height = 23}
            JobPmService_PMSectionIDFilterComboBox.ControlPermissions.SecurityGroup = "Jobs"
            JobPmService_PMSectionIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ' Each label is a separate field whose name is its control's name plus "_Label". The
            ' pairing exists only by name and by the View placing them side by side.
            JobPmService_PMSectionIDFilterComboBox_Label = New Label With {.Caption = "Section:"}
            JobPmService_PMSectionIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' The Service tab's engineer filter, built the same way as the section filter. Its
            ' label caption "Engineer:" is also used by AcceptanceEngineerTextBox_Label.
            Service_JobEngineerIDFilterComboBox = New ComboBox With {.Name = "Service_JobEngineerIDFilterComboBox", .IsFilter = True, .Height = 23}
            Service_JobEngineerIDFilterComboBox.ControlPermissions.SecurityGroup = "Jobs"
            Service_JobEngineerIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Service_JobEngineerIDFilterComboBox_Label = New Label With {.Caption = "Engineer:"}
            Service_JobEngineerIDFilterComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

            ' Main tab
            ClientNameTextBox = New NonMaskedTextBox With {.Name = "ClientNameTextBox", .Height = 23}
            ClientNameTextBox.ControlPermissions.SecurityGroup = "Jobs"
            ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ClientNameTextBox_Label = New Label With {.Caption = "Client:"}
            ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Field names say "Job" where captions say "Service Call". Search by the field name,
            ' not the caption, when tracing a caption to code.
            FullJobNumberTextBox = New NonMaskedTextBox With {.Name = "FullJobNumberTextBox", .Height = 23}
            FullJobNumberTextBox.ControlPermissions.SecurityGroup = "Jobs"
            FullJobNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            FullJobNumberTextBox_Label = New Label With {.Caption = "Service Call No:"}
            FullJobNumberTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            JobTypeNameTextBox = New NonMaskedTextBox With {.Name = "JobTypeNameTextBox", .Height = 23}
            JobTypeNameTextBox.ControlPermissions.SecurityGroup = "Jobs"
            JobTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobTypeNameTextBox_Label = New Label With {.Caption = "Call Type:"}
            JobTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' The status box is ReadOnly, so status cannot be typed here.
            JobStatusNameTextBox = New NonMaskedTextBox With {.Name = "JobStatusNameTextBox", .Height = 23}
            JobStatusNameTextBox.ControlPermissions.SecurityGroup = "Jobs"
            JobStatusNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobStatusNameTextBox_Label = New Label With {.Caption = "Status:"}
            JobStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' This is the only control set IsRequired. Its label is the only caption ending in
            ' "*", and that marker is plain caption text, so making another field required means
            ' changing both. The bound strings use 01 for both day and month, so they read the
            ' same whether parsed day-first or month-first. FormatString "dd/MM/yyyy" shows the
            ' day first.
            JobDateDatePicker = New DatePicker With {.Name = "JobDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
            JobDateDatePicker.ControlPermissions.SecurityGroup = "Jobs"
            JobDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            JobDateDatePicker_Label = New Label With {.Caption = "Commencement Date: *"}
            JobDateDatePicker_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' MaxLength 50 matches the eight Machine tab boxes. The three multi-line boxes allow
            ' 4000.
            ClientOrderNumberTextBox = New NonMaskedTextBox With {.Name = "ClientOrderNumberTextBox", .Height = 23, .MaxLength = 50}
            ClientOrderNumberTextBox.ControlPermissions.SecurityGroup = "Jobs"
            ClientOrderNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ClientOrderNumberTextBox_Label = New Label With {.Caption = "Client Order No:"}
            ClientOrderNumberTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Machine name and control system are ReadOnly on this tab, while the Machine tab's
            ' parameters are editable.
            MachineFullNameTextBox = New NonMaskedTextBox With {.Name = "MachineFullNameTextBox", .Height = 23}
            MachineFullNameTextBox.ControlPermissions.SecurityGroup = "Jobs"
            MachineFullNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            MachineFullNameTextBox_Label = New Label With {.Caption = "Machine:"}
            MachineFullNameTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            MachineControlSystemNameTextBox = New NonMaskedTextBox With {.Name = "MachineControlSystemNameTextBox", .Height = 23}
            MachineControlSystemNameTextBox.ControlPermissions.SecurityGroup = "Jobs"
            MachineControlSystemNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            MachineControlSystemNameTextBox_Label = New Label With {.Caption = "Control System:"}
            MachineControlSystemNameTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Warranty, Repair and Software Upgrade are three Enabled check boxes with no Height
            ' set, unlike the 23-pixel text inputs. Their captions end in "?" rather than ":".
            IsWarrantyCheckBox = New CheckBox With {.Name = "IsWarrantyCheckBox"}
            IsWarrantyCheckBox.ControlPermissions.SecurityGroup = "Jobs"
            IsWarrantyCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            IsWarrantyCheckBox_Label = New Label With {.Caption = "Warranty?"}
            IsWarrantyCheckBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            IsRepairCheckBox = New CheckBox With {.Name = "IsRepairCheckBox"}
            IsRepairCheckBox.ControlPermissions.SecurityGroup = "Jobs"
            IsRepairCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            IsRepairCheckBox_Label = New Label With {.Caption = "Repair?"}
            IsRepairCheckBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            IsSoftwareUpgradeCheckBox = New CheckBox With {.Name = "IsSoftwareUpgradeCheckBox"}
            IsSoftwareUpgradeCheckBox.ControlPermissions.SecurityGroup = "Jobs"
            IsSoftwareUpgradeCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            IsSoftwareUpgradeCheckBox_Label = New Label With {.Caption = "Software Upgrade?"}
            IsSoftwareUpgradeCheckBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Notes is multi-line with MaxLength 4000, the same two settings as the engineer and
            ' customer remarks. It is given the same Height 23 as the single-line boxes.
            NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .Height = 23, .IsMultiLine = True, .MaxLength = 4000}
            NotesTextBox.ControlPermissions.SecurityGroup = "Jobs"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            NotesTextBox_Label = New Label With {.Caption = "Notes:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Typed as Date? so the box can hold no value. "HH:mm" in the format string is a
            ' 24-hour time after a day-first date, so a quarter past two in the afternoon shows as
            ' 14:15.
            CreatedDateTimeTextBox = New MaskedDateTimeTextBox(Of Date?) With {.Name = "CreatedDateTimeTextBox", .FormatString = "dd/MM/yyyy HH:mm", .Height = 23}
            CreatedDateTimeTextBox.ControlPermissions.SecurityGroup = "Jobs"
            CreatedDateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CreatedDateTimeTextBox_Label = New Label With {.Caption = "Created:"}
            CreatedDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Created By is ReadOnly, like the created time above it.
            JobCreatedByUserDisplayNameTextBox = New NonMaskedTextBox With {.Name = "JobCreatedByUserDisplayNameTextBox", .Height = 23}
            JobCreatedByUserDisplayNameTextBox.ControlPermissions.SecurityGroup = "Jobs"
            JobCreatedByUserDisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            JobCreatedByUserDisplayNameTextBox_Label = New Label With {.Caption = "Created By:"}
            JobCreatedByUserDisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

            ' Machine tab: the parameters recorded on this service call
            NCModelTextBox = New NonMaskedTextBox With {.Name = "NCModelTextBox", .Height = 23, .MaxLength = 50}
            NCModelTextBox.ControlPermissions.SecurityGroup = "Jobs"
            NCModelTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            NCModelTextBox_Label = New Label With {.Caption = "NC Model:"}
            NCModelTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            NCSerialNoTextBox = New NonMaskedTextBox With {.Name = "NCSerialNoTextBox", .Height = 23, .MaxLength = 50}
            NCSerialNoTextBox.ControlPermissions.SecurityGroup = "Jobs"
            NCSerialNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            NCSerialNoTextBox_Label = New Label With {.Caption = "NC Serial No:"}
            NCSerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            NCControlUnitTextBox = New NonMaskedTextBox With {.Name = "NCControlUnitTextBox", .Height = 23, .MaxLength = 50}
            NCControlUnitTextBox.ControlPermissions.SecurityGroup = "Jobs"
            NCControlUnitTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            NCControlUnitTextBox_Label = New Label With {.Caption = "NC Control Unit:"}
            NCControlUnitTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' OEM and COA numbers follow the same 50-character limit as the NC fields.
            OEMNoTextBox = New NonMaskedTextBox With {.Name = "OEMNoTextBox", .Height = 23, .MaxLength = 50}
            OEMNoTextBox.ControlPermissions.SecurityGroup = "Jobs"
            OEMNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            OEMNoTextBox_Label = New Label With {.Caption = "OEM No:"}
            OEMNoTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            COANoTextBox = New NonMaskedTextBox With {.Name = "COANoTextBox", .Height = 23, .MaxLength = 50}
            COANoTextBox.ControlPermissions.SecurityGroup = "Jobs"
            COANoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            COANoTextBox_Label = New Label With {.Caption = "COA No:"}
            COANoTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Main A and Main B software boxes are separate fields with the same settings.
            MainASoftwareTextBox = New NonMaskedTextBox With {.Name = "MainASoftwareTextBox", .Height = 23, .MaxLength = 50}
            MainASoftwareTextBox.ControlPermissions.SecurityGroup = "Jobs"
            MainASoftwareTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            MainASoftwareTextBox_Label = New Label With {.Caption = "Main A Software:"}
            MainASoftwareTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            MainBSoftwareTextBox = New NonMaskedTextBox With {.Name = "MainBSoftwareTextBox", .Height = 23, .MaxLength = 50}
            MainBSoftwareTextBox.ControlPermissions.SecurityGroup = "Jobs"
            MainBSoftwareTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            MainBSoftwareTextBox_Label = New Label With {.Caption = "Main B Software:"}
            MainBSoftwareTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Ladder is the last of the eight machine parameters.
            LadderTextBox = New NonMaskedTextBox With {.Name = "LadderTextBox", .Height = 23, .MaxLength = 50}
            LadderTextBox.ControlPermissions.SecurityGroup = "Jobs"
            LadderTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            LadderTextBox_Label = New Label With {.Caption = "Ladder:"}
            LadderTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"

            ' Service tab: the sign-off of the engineer chosen in the tab filter
            AcceptanceEngineerTextBox = New NonMaskedTextBox With {.Name = "AcceptanceEngineerTextBox", .Height = 23}
            AcceptanceEngineerTextBox.ControlPermissions.SecurityGroup = "Jobs"
            AcceptanceEngineerTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AcceptanceEngineerTextBox_Label = New Label With {.Caption = "Engineer:"}
            AcceptanceEngineerTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Engineer and customer remarks are both multi-line with a 4000-character limit.
            EngineerRemarksTextBox = New NonMaskedTextBox With {.Name = "EngineerRemarksTextBox", .Height = 23, .IsMultiLine = True, .MaxLength = 4000}
            EngineerRemarksTextBox.ControlPermissions.SecurityGroup = "Jobs"
            EngineerRemarksTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            EngineerRemarksTextBox_Label = New Label With {.Caption = "Engineer Remarks:"}
            EngineerRemarksTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            CustomerRemarksTextBox = New NonMaskedTextBox With {.Name = "CustomerRemarksTextBox", .Height = 23, .IsMultiLine = True, .MaxLength = 4000}
            CustomerRemarksTextBox.ControlPermissions.SecurityGroup = "Jobs"
            CustomerRemarksTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            CustomerRemarksTextBox_Label = New Label With {.Caption = "Customer Remarks:"}
            CustomerRemarksTextBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' The two operational check boxes are Enabled, so the user sets them directly.
            IsMachineFullyOperationalCheckBox = New CheckBox With {.Name = "IsMachineFullyOperationalCheckBox"}
            IsMachineFullyOperationalCheckBox.ControlPermissions.SecurityGroup = "Jobs"
            IsMachineFullyOperationalCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            IsMachineFullyOperationalCheckBox_Label = New Label With {.Caption = "Machine Fully Operational?"}
            IsMachineFullyOperationalCheckBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            IsSafetyFunctionsOperationalCheckBox = New CheckBox With {.Name = "IsSafetyFunctionsOperationalCheckBox"}
            IsSafetyFunctionsOperationalCheckBox.ControlPermissions.SecurityGroup = "Jobs"
            IsSafetyFunctionsOperationalCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            IsSafetyFunctionsOperationalCheckBox_Label = New Label With {.Caption = "Safety Function Operational?"}
            IsSafetyFunctionsOperationalCheckBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' IsCompleteCheckBox is the only check box set ReadOnly, so it shows completion but
            ' cannot be ticked on this screen.
            IsCompleteCheckBox = New CheckBox With {.Name = "IsCompleteCheckBox"}
            IsCompleteCheckBox.ControlPermissions.SecurityGroup = "Jobs"
            IsCompleteCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            IsCompleteCheckBox_Label = New Label With {.Caption = "Job Complete?"}
            IsCompleteCheckBox_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Same bounds and format as the commencement date, but not IsRequired and with no "*"
            ' in its label.
            ReportIssueDateDatePicker = New DatePicker With {.Name = "ReportIssueDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
            ReportIssueDateDatePicker.ControlPermissions.SecurityGroup = "Jobs"
            ReportIssueDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ReportIssueDateDatePicker_Label = New Label With {.Caption = "Report Issue Date:"}
            ReportIssueDateDatePicker_Label.ControlPermissions.SecurityGroup = "Jobs"
            ' Not marked IsFilter, unlike the two filter combos, so it is an ordinary Enabled
            ' input.
            AcceptanceCustomerContactIDComboBox = New ComboBox With {.Name = "AcceptanceCustomerContactIDComboBox", .Height = 23}
            AcceptanceCustomerContactIDComboBox.ControlPermissions.SecurityGroup = "Jobs"
            AcceptanceCustomerContactIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            AcceptanceCustomerContactIDComboBox_Label = New Label With {.Caption = "Accepted By:"}
            AcceptanceCustomerContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Jobs"

            ' Grid labels
            TimesheetSummaryGrid_Label = New Label With {.Caption = "Engineers and Timesheets:"}
            TimesheetSummaryGrid_Label.ControlPermissions.SecurityGroup = "Jobs"
            AdditionalDemoItemGrid_Label = New Label With {.Caption = "Additional Items Demonstrated:"}
            AdditionalDemoItemGrid_Label.ControlPermissions.SecurityGroup = "Jobs"
            JobCheckList_ItemsDemonstratedGrid_Label = New Label With {.Caption = "Items Demonstrated:"}
            JobCheckList_ItemsDemonstratedGrid_Label.ControlPermissions.SecurityGroup = "Jobs"
            JobOperatorGrid_Label = New Label With {.Caption = "Operators Trained:"}
            JobOperatorGrid_Label.ControlPermissions.SecurityGroup = "Jobs"

            ' Timesheet summary grid: one row per engineer of the job
            TimesheetSummaryGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetSummaryGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetSummaryGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetSummaryGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' COLUMN_ERRORBUTTON is the only bookkeeping column with a number (21) in the fourth
            ' argument. It is also the only column in any grid pinned left.
            TimesheetSummaryGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetSummaryGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Data columns take their names from the silo's Fields constants, so they follow the
            ' data field names. The ID columns are Integer, Hidden, and pass Nothing where visible
            ' columns pass "Jobs".
            TimesheetSummaryGrid_Columns.EngineerUID = New GridColumn(TimesheetSummary.Fields.ENGINEERUID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetSummaryGrid_Columns.JobEngineerID = New GridColumn(TimesheetSummary.Fields.JOBENGINEERID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetSummaryGrid_Columns.JobID = New GridColumn(TimesheetSummary.Fields.JOBID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Visible columns pass "Jobs" as the fourteenth argument, while hidden ones pass
            ' Nothing. Each visible column also sets exactly one of two numbers: the fourth
            ' argument (90 for Work Hours) or the eleventh (100 here), never both.
            TimesheetSummaryGrid_Columns.EngineerUserDisplayName = New GridColumn(TimesheetSummary.Fields.ENGINEERUSERDISPLAYNAME, ColumnType.Text, "Engineer", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The two hour columns are right-aligned text and Report Issued is centred. All three
            ' are ReadOnly.
            TimesheetSummaryGrid_Columns.TotalWorkHoursText = New GridColumn(TimesheetSummary.Fields.TOTALWORKHOURSTEXT, ColumnType.Text, "Work Hours", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetSummaryGrid_Columns.TotalTravelHoursText = New GridColumn(TimesheetSummary.Fields.TOTALTRAVELHOURSTEXT, ColumnType.Text, "Travel Hours", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetSummaryGrid_Columns.IsReportIssuedText = New GridColumn(TimesheetSummary.Fields.ISREPORTISSUEDTEXT, ColumnType.Text, "Report Issued", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Button columns use literal names formed from the grid name plus the button, so no
            ' two grids share a button column name. Both buttons are pinned right. Add Timesheet
            ' passes True, False as the seventh and eighth arguments, where every Delete button
            ' passes True, True.
            TimesheetSummaryGrid_Columns.AddTimesheetButton = New GridColumn("TIMESHEETSUMMARYGRID_ADDTIMESHEETBUTTON", ColumnType.Button, "Add Timesheet", 110, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            TimesheetSummaryGrid_Columns.DeleteButton = New GridColumn("TIMESHEETSUMMARYGRID_DELETEBUTTON", ColumnType.Button, "Delete", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, True, True, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The grid receives JOBENGINEERID, the same field as its hidden JobEngineerID column.
            ' This grid and MachineIssueGrid are the only ones passing False as the ninth
            ' argument; the other seven pass True.
            TimesheetSummaryGrid = New Grid("TimesheetSummaryGrid", GetType(TimesheetSummaryGrid_Columns), TimesheetSummary.Fields.JOBENGINEERID, PermissionType.Enabled, False, False, True, False, False, False, "Jobs", False, Nothing, Nothing, Nothing, False, False)

            ' PM service grid: the job's PM actions of the section chosen in the tab filter
            JobPmServiceGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' JobID, PMActionID and PMSectionID are hidden Integers. The section is shown through
            ' the read-only PMSectionName column instead.
            JobPmServiceGrid_Columns.JobID = New GridColumn(JobPMService_Details.Fields.JOBID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.PMActionID = New GridColumn(JobPMService_Details.Fields.PMACTIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.PMSectionID = New GridColumn(JobPMService_Details.Fields.PMSECTIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Section is fixed at 150 in the fourth argument, while Item sets 150 in the eleventh,
            ' following the one-or-the-other rule above.
            JobPmServiceGrid_Columns.PMSectionName = New GridColumn(JobPMService_Details.Fields.PMSECTIONNAME, ColumnType.Text, "Section", 150, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.PMLineName = New GridColumn(JobPMService_Details.Fields.PMLINENAME, ColumnType.Text, "Item", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 150, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' PostSeparator29976 is a Separator-type column with 4 in the fourth argument. It sits
            ' between the read-only Section and Item columns and the editable action columns. Its
            ' name is a literal, not a Fields constant.
            JobPmServiceGrid_Columns.PostSeparator29976 = New GridColumn("PostSeparator29976", ColumnType.Separator, Nothing, 4, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Check/Adjust, Clean and Replace each come as a check box column followed by a combo
            ' column with the same caption, while Further Action has only a combo. In every grid,
            ' each Enabled data column passes True as the tenth argument, and read-only, hidden
            ' and button columns pass False.
            JobPmServiceGrid_Columns.IsCheckAdjust = New GridColumn(JobPMService_Details.Fields.ISCHECKADJUST, ColumnType.CheckBox, "Check/Adjust", 80, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Each of the four action combo columns names PMActionType's PMACTIONTYPEID and
            ' PMACTIONTYPENAME fields as its twentieth and twenty-first arguments. Changing one
            ' pair without the others would make the combos disagree.
            JobPmServiceGrid_Columns.CheckAdjustActionTypeID = New GridColumn(JobPMService_Details.Fields.CHECKADJUSTACTIONTYPEID, ColumnType.ComboBox, "Check/Adjust", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, PMActionType.Fields.PMACTIONTYPEID, PMActionType.Fields.PMACTIONTYPENAME, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.IsClean = New GridColumn(JobPMService_Details.Fields.ISCLEAN, ColumnType.CheckBox, "Clean", 80, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.CleanActionTypeID = New GridColumn(JobPMService_Details.Fields.CLEANACTIONTYPEID, ColumnType.ComboBox, "Clean", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, PMActionType.Fields.PMACTIONTYPEID, PMActionType.Fields.PMACTIONTYPENAME, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.IsReplace = New GridColumn(JobPMService_Details.Fields.ISREPLACE, ColumnType.CheckBox, "Replace", 80, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.ReplaceActionTypeID = New GridColumn(JobPMService_Details.Fields.REPLACEACTIONTYPEID, ColumnType.ComboBox, "Replace", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, PMActionType.Fields.PMACTIONTYPEID, PMActionType.Fields.PMACTIONTYPENAME, Nothing, Nothing, Nothing, Nothing)
            JobPmServiceGrid_Columns.FurtherActionTypeID = New GridColumn(JobPMService_Details.Fields.FURTHERACTIONTYPEID, ColumnType.ComboBox, "Further Action", 140, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, PMActionType.Fields.PMACTIONTYPEID, PMActionType.Fields.PMACTIONTYPENAME, Nothing, Nothing, Nothing, Nothing)
            ' Notes is editable with 500 in the eleventh argument, the largest such number in this
            ' constructor.
            JobPmServiceGrid_Columns.Notes = New GridColumn(JobPMService_Details.Fields.NOTES, ColumnType.Text, "Notes", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, 500, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Passes PMACTIONID, the field of the hidden PMActionID column.
            JobPmServiceGrid = New Grid("JobPmServiceGrid", GetType(JobPmServiceGrid_Columns), JobPMService_Details.Fields.PMACTIONID, PermissionType.Enabled, False, False, True, False, True, False, "Jobs", False, Nothing, Nothing, Nothing, False, False)

            ' Installation check list grid
            JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsCheckedGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' IsActive is a hidden CheckBox column, kept on each row but never shown.
            JobCheckList_ItemsCheckedGrid_Columns.IsActive = New GridColumn(JobCheckList.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsCheckedGrid_Columns.JobChecklistID = New GridColumn(JobCheckList.Fields.JOBCHECKLISTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsCheckedGrid_Columns.JobID = New GridColumn(JobCheckList.Fields.JOBID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsCheckedGrid_Columns.ChecklistItemName = New GridColumn(JobCheckList.Fields.CHECKLISTITEMNAME, ColumnType.Text, "Item", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Captioned "Checked". The demonstration grid binds the same ISCHECKED field under the
            ' caption "Demonstrated".
            JobCheckList_ItemsCheckedGrid_Columns.IsChecked = New GridColumn(JobCheckList.Fields.ISCHECKED, ColumnType.CheckBox, "Checked", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Passes JOBCHECKLISTID, the field of the hidden JobChecklistID column. This grid has
            ' no Delete column.
            JobCheckList_ItemsCheckedGrid = New Grid("JobCheckList_ItemsCheckedGrid", GetType(JobCheckList_ItemsCheckedGrid_Columns), JobCheckList.Fields.JOBCHECKLISTID, PermissionType.Enabled, False, False, True, False, True, False, "Jobs", False, Nothing, Nothing, Nothing, False, False)

            ' MachineInstallation_LatheGrid: the machine's installation levels of that machine kind
            MachineInstallation_LatheGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_LatheGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_LatheGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_LatheGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_LatheGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_LatheGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Four hidden Integer IDs: machine, installation, installation key and installation
            ' type.
            MachineInstallation_LatheGrid_Columns.MachineID = New GridColumn(MachineInstallationDetails.Fields.MACHINEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_LatheGrid_Columns.MachineInstallationID = New GridColumn(MachineInstallationDetails.Fields.MACHINEINSTALLATIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_LatheGrid_Columns.MachineInstallationKeyID = New GridColumn(MachineInstallationDetails.Fields.MACHINEINSTALLATIONKEYID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_LatheGrid_Columns.MachineInstallationTypeID = New GridColumn(MachineInstallationDetails.Fields.MACHINEINSTALLATIONTYPEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Level is a read-only name with 150 in the fourth argument, while Value is editable
            ' text with 50 in the eleventh.
            MachineInstallation_LatheGrid_Columns.MachineInstallationKeyName = New GridColumn(MachineInstallationDetails.Fields.MACHINEINSTALLATIONKEYNAME, ColumnType.Text, "Level", 150, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_LatheGrid_Columns.MachineInstallationValue = New GridColumn(MachineInstallationDetails.Fields.MACHINEINSTALLATIONVALUE, ColumnType.Text, "Value", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, 50, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Passes MACHINEINSTALLATIONKEYID rather than MACHINEINSTALLATIONID, so this grid is
            ' given the level key's field, not the installation's.
            MachineInstallation_LatheGrid = New Grid("MachineInstallation_LatheGrid", GetType(MachineInstallation_LatheGrid_Columns), MachineInstallationDetails.Fields.MACHINEINSTALLATIONKEYID, PermissionType.Enabled, False, False, True, False, True, False, "Jobs", False, Nothing, Nothing, Nothing, False, False)

            ' MachineInstallation_MachiningCentreGrid: the machine's installation levels of that machine kind
            MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_MachiningCentreGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_MachiningCentreGrid_Columns.MachineID = New GridColumn(MachineInstallationDetails.Fields.MACHINEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationID = New GridColumn(MachineInstallationDetails.Fields.MACHINEINSTALLATIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationKeyID = New GridColumn(MachineInstallationDetails.Fields.MACHINEINSTALLATIONKEYID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationTypeID = New GridColumn(MachineInstallationDetails.Fields.MACHINEINSTALLATIONTYPEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Same read-only Level and editable Value pair as the lathe grid.
            MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationKeyName = New GridColumn(MachineInstallationDetails.Fields.MACHINEINSTALLATIONKEYNAME, ColumnType.Text, "Level", 150, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineInstallation_MachiningCentreGrid_Columns.MachineInstallationValue = New GridColumn(MachineInstallationDetails.Fields.MACHINEINSTALLATIONVALUE, ColumnType.Text, "Value", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, 50, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Same key field and arguments as the lathe grid.
            MachineInstallation_MachiningCentreGrid = New Grid("MachineInstallation_MachiningCentreGrid", GetType(MachineInstallation_MachiningCentreGrid_Columns), MachineInstallationDetails.Fields.MACHINEINSTALLATIONKEYID, PermissionType.Enabled, False, False, True, False, True, False, "Jobs", False, Nothing, Nothing, Nothing, False, False)

            ' Additional demonstration items: rows are typed in and deleted here
            AdditionalDemoItemGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AdditionalDemoItemGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AdditionalDemoItemGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AdditionalDemoItemGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AdditionalDemoItemGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AdditionalDemoItemGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' AdditionalDemoItemID and JobID are hidden, and AdditionalDemoItemID's field is the
            ' one passed to the Grid below.
            AdditionalDemoItemGrid_Columns.AdditionalDemoItemID = New GridColumn(AdditionalDemoItem.Fields.ADDITIONALDEMOITEMID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            AdditionalDemoItemGrid_Columns.JobID = New GridColumn(AdditionalDemoItem.Fields.JOBID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Item is the only visible data column here and it is editable.
            AdditionalDemoItemGrid_Columns.AdditionalDemoItemName = New GridColumn(AdditionalDemoItem.Fields.ADDITIONALDEMOITEMNAME, ColumnType.Text, "Item", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, 100, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The Delete button column is pinned right with True, True in the seventh and eighth
            ' arguments, like every Delete column.
            AdditionalDemoItemGrid_Columns.DeleteButton = New GridColumn("ADDITIONALDEMOITEMGRID_DELETEBUTTON", ColumnType.Button, "Delete", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, True, True, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' This grid and JobOperatorGrid are the only ones passing True as the twelfth
            ' argument; every other grid passes False.
            AdditionalDemoItemGrid = New Grid("AdditionalDemoItemGrid", GetType(AdditionalDemoItemGrid_Columns), AdditionalDemoItem.Fields.ADDITIONALDEMOITEMID, PermissionType.Enabled, False, False, True, False, True, False, "Jobs", True, Nothing, Nothing, Nothing, False, False)

            ' Demonstration check list grid
            JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsDemonstratedGrid_Columns.IsActive = New GridColumn(JobCheckList.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsDemonstratedGrid_Columns.JobChecklistID = New GridColumn(JobCheckList.Fields.JOBCHECKLISTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsDemonstratedGrid_Columns.JobID = New GridColumn(JobCheckList.Fields.JOBID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobCheckList_ItemsDemonstratedGrid_Columns.ChecklistItemName = New GridColumn(JobCheckList.Fields.CHECKLISTITEMNAME, ColumnType.Text, "Item", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Same ISCHECKED field as the installation list, captioned "Demonstrated" here.
            JobCheckList_ItemsDemonstratedGrid_Columns.IsChecked = New GridColumn(JobCheckList.Fields.ISCHECKED, ColumnType.CheckBox, "Demonstrated", 90, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Unlike the installation check-list grid, this one has a Delete column, named from
            ' this grid's name.
            JobCheckList_ItemsDemonstratedGrid_Columns.DeleteButton = New GridColumn("JOBCHECKLIST_ITEMSDEMONSTRATEDGRID_DELETEBUTTON", ColumnType.Button, "Delete", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, True, True, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Passes JOBCHECKLISTID like the installation list, but False as the twelfth argument,
            ' unlike the two typed-in grids.
            JobCheckList_ItemsDemonstratedGrid = New Grid("JobCheckList_ItemsDemonstratedGrid", GetType(JobCheckList_ItemsDemonstratedGrid_Columns), JobCheckList.Fields.JOBCHECKLISTID, PermissionType.Enabled, False, False, True, False, True, False, "Jobs", False, Nothing, Nothing, Nothing, False, False)

            ' Operators trained: rows are typed in and deleted here
            JobOperatorGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobOperatorGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobOperatorGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobOperatorGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobOperatorGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobOperatorGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobOperatorGrid_Columns.JobID = New GridColumn(JobOperator.Fields.JOBID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' OperatorID is hidden. Its field is the one passed to the Grid, not JobID.
            JobOperatorGrid_Columns.OperatorID = New GridColumn(JobOperator.Fields.OPERATORID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Operator is the only visible data column and is editable, captioned "Operator".
            JobOperatorGrid_Columns.OperatorName = New GridColumn(JobOperator.Fields.OPERATORNAME, ColumnType.Text, "Operator", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, True, 100, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            JobOperatorGrid_Columns.DeleteButton = New GridColumn("JOBOPERATORGRID_DELETEBUTTON", ColumnType.Button, "Delete", 60, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, True, True, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' True as the twelfth argument, matching AdditionalDemoItemGrid.
            JobOperatorGrid = New Grid("JobOperatorGrid", GetType(JobOperatorGrid_Columns), JobOperator.Fields.OPERATORID, PermissionType.Enabled, False, False, True, False, True, False, "Jobs", True, Nothing, Nothing, Nothing, False, False)

            ' Machine issues: Edit Issue opens the issue; the drop-down edits this job's action or adds one
            MachineIssueGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, Telerik.WinControls.UI.PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' ActionID, IssueID, JobID, MachineID and TrafficLightID are hidden Integers.
            ' IssueID's field is the one passed to the Grid.
            MachineIssueGrid_Columns.ActionID = New GridColumn(MachineIssue.Fields.ACTIONID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.IssueID = New GridColumn(MachineIssue.Fields.ISSUEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.JobID = New GridColumn(MachineIssue.Fields.JOBID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.MachineID = New GridColumn(MachineIssue.Fields.MACHINEID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.TrafficLightID = New GridColumn(MachineIssue.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' HasAction and HasNoAction are hidden CheckBox columns. HasAction must be assigned
            ' before the menu list below reads it.
            MachineIssueGrid_Columns.HasAction = New GridColumn(MachineIssue.Fields.HASACTION, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.HasNoAction = New GridColumn(MachineIssue.Fields.HASNOACTION, ColumnType.CheckBox, Nothing, Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Issue number, title, status, priority and action are all ReadOnly. Title and action
            ' set their number in the eleventh argument, the others in the fourth.
            MachineIssueGrid_Columns.IssueNumber = New GridColumn(MachineIssue.Fields.ISSUENUMBER, ColumnType.Text, "Issue No.", 70, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.ShortIssueTitle = New GridColumn(MachineIssue.Fields.SHORTISSUETITLE, ColumnType.Text, "Issue", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.IssueStatusName = New GridColumn(MachineIssue.Fields.ISSUESTATUSNAME, ColumnType.Text, "Status", 80, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            MachineIssueGrid_Columns.ActionPriorityName = New GridColumn(MachineIssue.Fields.ACTIONPRIORITYNAME, ColumnType.Text, "Priority", 80, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Captioned "Action", the same caption as the drop-down button column below.
            MachineIssueGrid_Columns.ShortActionDetails = New GridColumn(MachineIssue.Fields.SHORTACTIONDETAILS, ColumnType.Text, "Action", Nothing, Telerik.WinControls.UI.PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 150, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' Edit Issue is pinned right and passes False in the seventh and eighth arguments,
            ' unlike the Delete columns.
            MachineIssueGrid_Columns.EditIssueButton = New GridColumn("MACHINEISSUEGRID_EDITISSUEBUTTON", ColumnType.Button, "Edit Issue", 80, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The list reads MachineIssueGrid_Columns.HasAction at this point, so it must stay
            ' after the HasAction assignment; moved earlier, it would pick up whatever that field
            ' held before. Edit Action passes the column as its last argument and Add Action
            ' passes Nothing. Edit Action uses the Default item type and Add Action uses Standard,
            ' with True as its seventh argument.
            Dim machineIssueMenu As New List(Of DropDownButtonMenuItem) From {
                New DropDownButtonMenuItem("MACHINEISSUEGRID_EDITISSUEACTIONBUTTON", "Edit Action", Nothing, Nothing, "Jobs", False, False, DropDownButtonMenuItemType.Default, Nothing, MachineIssueGrid_Columns.HasAction),
                New DropDownButtonMenuItem("MACHINEISSUEGRID_ADDISSUEACTION_ADDBUTTON", "Add Action", Nothing, Nothing, "Jobs", False, True, DropDownButtonMenuItemType.Standard, Nothing, Nothing)}
            ' The drop-down column takes the menu list as its twenty-second argument. It is the
            ' only ColumnType.DropDownButton column here.
            MachineIssueGrid_Columns.GridDropdownButton = New GridColumn("MACHINEISSUEGRID_DROPDOWNBUTTON", ColumnType.DropDownButton, "Action", 70, Telerik.WinControls.UI.PinnedColumnPosition.Right, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Jobs", ColumnSummaryType.None, Nothing, False, False, ContentAlignment.MiddleLeft, Nothing, Nothing, machineIssueMenu, Nothing, Nothing, Nothing)
            ' Passes ISSUEID, and False as the ninth argument like TimesheetSummaryGrid.
            MachineIssueGrid = New Grid("MachineIssueGrid", GetType(MachineIssueGrid_Columns), MachineIssue.Fields.ISSUEID, PermissionType.Enabled, False, False, True, False, False, False, "Jobs", False, Nothing, Nothing, Nothing, False, False)

            ' Assemble the tab strip
            Tabs = New TabStrip(New List(Of Tab)({MainTab, MachineTab, JobPmServiceTab, InstallationTab, DemonstrationTab, MachineIssueTab, ServiceTab}), "Main")
            ' Runs last, once every tab and control exists, using the configuration stored at the
            ' start of the constructor.
            Tabs.UseCustomKeyHandlers(_cfg)
        End Sub

    End Class

End Namespace
