' Holds, for the job details view, references to its header labels, tab strip and tabs, per-tab
' save and cancel buttons, filter combo boxes, input controls with their caption labels, and
' grids, alongside nullable job, machine, warranty and engineer values. Every member is an
' auto-implemented property, so assigning one just stores the value or control reference, with no
' checks and no change events. Only the header title and subtitle labels are bound to IFields, so
' code holding the object through that interface reaches just those two; everything else needs a
' Fields reference.
Imports CloudStreet.WinForms.Interfaces

Namespace Job.Details

    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Being ReadOnly, _cfg can be set only in its declaration or in a constructor of this
        ''' class; after construction the reference cannot be replaced, though the Configuration
        ''' object it points to can still be changed through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

#Region "Header Panel"


        ''' <summary>
        ''' The Implements clause maps this property to IFields.HeaderPanelTitleLabel, so reads and
        ''' writes through the interface and through Fields hit the same backing label; the property
        ''' can be renamed without breaking the mapping, but its type must keep matching the
        ''' interface member or the class will not compile.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the two labels above, this one carries no Implements clause, so it is reachable
        ''' only through a Fields reference, not through IFields.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label

#End Region

        ''' <summary>
        ''' As a Nullable(Of Integer), an unset screen ID stays Nothing rather than 0, and a test
        ''' such as AppScreenID = 3 yields Nothing, which an If treats as False.
        ''' </summary>
        Public Property AppScreenID As System.Nullable(Of Integer)

        ' Tabs
        Public Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip

        ''' <summary>
        ''' Each tab is held apart from the Tabs strip above; setting one of these properties only
        ''' stores the reference and does not add the tab to the strip.
        ''' </summary>
        Public Property MainTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property MachineTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property JobPmServiceTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property InstallationTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property DemonstrationTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property MachineIssueTab As CloudStreet.WinForms.Layout.Tabs.Tab
        Public Property ServiceTab As CloudStreet.WinForms.Layout.Tabs.Tab

        ' Buttons  
        Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button    ' Main  
        ''' <summary>
        ''' Together with MainSaveButton this forms the Main pair; Machine, JobPmService,
        ''' Installation, Demonstration and Service each get the same save and cancel pair, while
        ''' MachineIssueTab has none among these properties, its only button here being
        ''' MachineIssue_AddIssueAction_AddButton.
        ''' </summary>
        Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MachineSaveButton As CloudStreet.WinForms.Controls.Buttons.Button    ' Machine  
        Public Property MachineCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property JobPmServiceSaveButton As CloudStreet.WinForms.Controls.Buttons.Button    ' JobPmService  
        Public Property JobPmServiceCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

        Public Property InstallationSaveButton As CloudStreet.WinForms.Controls.Buttons.Button    ' Installation
        Public Property InstallationCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property DemonstrationSaveButton As CloudStreet.WinForms.Controls.Buttons.Button    ' Demonstration
        Public Property DemonstrationCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property ServiceSaveButton As CloudStreet.WinForms.Controls.Buttons.Button    ' Service  
        Public Property ServiceCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

        ' OtherButtons ..
        Public Property CloseJobButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_ViewTimesheetButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_AddJobEngineerButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property MachineIssue_AddIssueAction_AddButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Service_JobCompleteButton As CloudStreet.WinForms.Controls.Buttons.Button    ' Complete  
        Public Property Service_IssueReportButton As CloudStreet.WinForms.Controls.Buttons.Button    ' IssueReport  

        ' custom filters  ..... 
        Public Property JobPmService_PMSectionIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        ''' <summary>
        ''' Each filter combo box has a _Label property beside it; the two are separate references,
        ''' so showing, hiding or moving a filter through one leaves the other as it was.
        ''' </summary>
        Public Property JobPmService_PMSectionIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property Service_JobEngineerIDFilterComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
        Public Property Service_JobEngineerIDFilterComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

#Region "Fields"

        ''' <summary>
        ''' Every value in this region is a String or a Nullable type, so an unset value is Nothing
        ''' rather than 0, False or a default date; reading .Value while HasValue is False throws
        ''' InvalidOperationException, whereas GetValueOrDefault returns 0, False or Date.MinValue
        ''' instead.
        ''' </summary>
        Public Property ClientID As System.Nullable(Of Integer)
        Public Property GeneralComments As String
        ''' <summary>
        ''' These Nullable(Of Boolean) flags have three states. With IsJobClosed = Nothing, both If
        ''' IsJobClosed Then and If Not IsJobClosed Then skip their blocks, because Not Nothing is
        ''' still Nothing and If treats Nothing as False; compare with = True or use
        ''' GetValueOrDefault when an unset flag must count as one side.
        ''' </summary>
        Public Property IsJobClosed As System.Nullable(Of Boolean)
        Public Property IsNewPMService As System.Nullable(Of Boolean)
        Public Property IsNotClosed As System.Nullable(Of Boolean)
        Public Property IsNotCompleteAndPMService As System.Nullable(Of Boolean)
        Public Property IsNotCompleteAndService As System.Nullable(Of Boolean)
        Public Property JobClosedByUID As System.Nullable(Of Integer)
        ''' <summary>
        ''' JobClosedDate, JobClosedByUID and IsJobClosed are not linked here; each is stored on its
        ''' own, so code that marks a job closed has to assign all three itself.
        ''' </summary>
        Public Property JobClosedDate As System.Nullable(Of Date)
        Public Property JobID As System.Nullable(Of Integer)
        Public Property JobNumber As System.Nullable(Of Integer)
        Public Property JobStatusID As System.Nullable(Of Integer)
        Public Property JobTypeID As System.Nullable(Of Integer)
        Public Property MachineCOANo As String
        Public Property MachineID As System.Nullable(Of Integer)
        Public Property MachineLadder As String
        Public Property MachineMainASoftware As String
        Public Property MachineMainBSoftware As String
        Public Property MachineNCControlUnit As String
        Public Property MachineNCModel As String
        Public Property MachineNCSerialNo As String
        Public Property MachineOEMNo As String
        Public Property SubtitleText As String
        Public Property TrafficLightID As System.Nullable(Of Integer)
        ''' <summary>
        ''' Neither setter compares the two warranty dates, so an end before the start is stored as
        ''' given; a test such as WarrantyEndDate &gt;= Date.Today gives Nothing, treated as False
        ''' by If, when the end date is unset.
        ''' </summary>
        Public Property WarrantyEndDate As System.Nullable(Of Date)
        Public Property WarrantyStartDate As System.Nullable(Of Date)
        ''' <summary>
        ''' Lathe and MachiningCentre installation type IDs are held side by side, so both can carry
        ''' values at once and either can be Nothing independently of the other.
        ''' </summary>
        Public Property MachineInstallationTypeID_Lathe As System.Nullable(Of Integer)
        Public Property MachineInstallationTypeID_MachiningCentre As System.Nullable(Of Integer)
        Public Property IsNotComplete As System.Nullable(Of Boolean)
        Public Property EngineerUID As System.Nullable(Of Integer)
        Public Property JobEngineerID As System.Nullable(Of Integer)

#End Region

#Region "Controls"

        ''' <summary>
        ''' From here each input control sits next to a property named after it with a _Label suffix
        ''' holding its caption label; as with the filters, the pair are independent references and
        ''' both must be updated when a control is hidden, moved or retitled.
        ''' </summary>
        Public Property ClientNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property ClientOrderNumberTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ClientOrderNumberTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CreatedDateTimeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Its type argument is Nullable(Of Date), so the value it holds may be Nothing as well as
        ''' a date, unlike the text boxes around it, which are NonMaskedTextBox.
        ''' </summary>
        Public Property CreatedDateTimeTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of System.Nullable(Of Date))
        Public Property FullJobNumberTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property FullJobNumberTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property IsRepairCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsRepairCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsSoftwareUpgradeCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsSoftwareUpgradeCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsWarrantyCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsWarrantyCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property JobCreatedByUserDisplayNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property JobCreatedByUserDisplayNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property JobDateDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property JobDateDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
        Public Property JobStatusNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property JobStatusNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property JobTypeNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property JobTypeNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property MachineControlSystemNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property MachineControlSystemNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property MachineFullNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property MachineFullNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property NotesTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property NotesTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property COANoTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property COANoTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property LadderTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property LadderTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property MainASoftwareTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property MainASoftwareTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property MainBSoftwareTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property MainBSoftwareTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property NCControlUnitTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property NCControlUnitTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property NCModelTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property NCModelTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property NCSerialNoTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property NCSerialNoTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property OEMNoTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property OEMNoTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

        Public Property IsCompleteCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsCompleteCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

        Public Property AcceptanceEngineerTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property AcceptanceEngineerTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property CustomerRemarksTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property CustomerRemarksTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property EngineerRemarksTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property EngineerRemarksTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
        Public Property IsMachineFullyOperationalCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsMachineFullyOperationalCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property IsSafetyFunctionsOperationalCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property IsSafetyFunctionsOperationalCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox
        Public Property ReportIssueDateDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property ReportIssueDateDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
        Public Property AcceptanceCustomerContactIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' This is the only combo box declared in the Controls region; the other two combo boxes
        ''' are the filters declared earlier.
        ''' </summary>
        Public Property AcceptanceCustomerContactIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

        ''' <summary>
        ''' Only TimesheetSummaryGrid, AdditionalDemoItemGrid, JobCheckList_ItemsDemonstratedGrid
        ''' and JobOperatorGrid have a caption label property; JobPmServiceGrid,
        ''' JobCheckList_ItemsCheckedGrid, both MachineInstallation grids and MachineIssueGrid have
        ''' none, so code looping over control and label pairs must not expect one for every grid.
        ''' </summary>
        Public Property TimesheetSummaryGrid As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property TimesheetSummaryGrid_Label As CloudStreet.WinForms.Controls.Labels.Label

        Public Property JobPmServiceGrid As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property JobCheckList_ItemsCheckedGrid As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property MachineInstallation_LatheGrid As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property MachineInstallation_MachiningCentreGrid As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property AdditionalDemoItemGrid As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property AdditionalDemoItemGrid_Label As CloudStreet.WinForms.Controls.Labels.Label
        ''' <summary>
        ''' Despite the shared JobCheckList prefix, this grid and JobCheckList_ItemsCheckedGrid are
        ''' separate Grid references, and only this one has a caption label.
        ''' </summary>
        Public Property JobCheckList_ItemsDemonstratedGrid As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property JobCheckList_ItemsDemonstratedGrid_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property JobOperatorGrid As CloudStreet.WinForms.Controls.Grids.Grid
        Public Property JobOperatorGrid_Label As CloudStreet.WinForms.Controls.Labels.Label
        Public Property MachineIssueGrid As CloudStreet.WinForms.Controls.Grids.Grid

#End Region

    End Class

End Namespace
