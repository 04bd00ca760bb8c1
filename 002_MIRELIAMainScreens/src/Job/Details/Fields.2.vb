' Holds, as plain auto-properties with no logic, the references a job details screen works
' through: header labels, a tab strip with seven tabs, per-tab buttons, filter combo boxes,
' nullable filter values, and labelled view controls. No property validates its value or raises a
' change notice, so code that assigns a control must do so before any code that reads it, and
' reassigning silently replaces the earlier reference. Two header labels are exposed through
' IFields; the other members are reached through the Fields type itself.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Grids
Imports MIRELIA.Common.Models.Job
Imports CloudStreet.WinForms.Interfaces

Namespace Job.Details

    Partial Public Class Fields
        Implements IFields

#Region "Interface Fields"

        ''' <summary>
        ''' The Implements clause maps this property and the subtitle label below onto IFields, so
        ''' code holding only an IFields reference can still set header text.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Has no Implements clause, unlike the two labels above, so it is only usable through a
        ''' Fields reference.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' Nullable, so it stays Nothing until assigned, which distinguishes an unset screen from a
        ''' screen ID of zero.
        ''' </summary>
        Public Property AppScreenID As Integer?

        ''' <summary>
        ''' The tab strip that will contain the tabs
        ''' </summary>
        Public Property Tabs As TabStrip

        ''' <summary>
        ''' There are seven tab references here, but only six of them get a save/cancel pair below.
        ''' MachineIssueTab has none and has its add-action button instead.
        ''' </summary>
        Public Property MainTab As Tab
        Public Property MachineTab As Tab
        Public Property JobPmServiceTab As Tab
        Public Property InstallationTab As Tab
        Public Property DemonstrationTab As Tab
        Public Property MachineIssueTab As Tab
        Public Property ServiceTab As Tab

        ''' <summary>
        ''' Each save/cancel pair is named after its tab, so a new tab with editing needs its own
        ''' pair following the same prefix.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        Public Property MachineSaveButton As Button
        Public Property MachineCancelButton As Button

        Public Property JobPmServiceSaveButton As Button
        Public Property JobPmServiceCancelButton As Button

        Public Property InstallationSaveButton As Button
        Public Property InstallationCancelButton As Button

        Public Property DemonstrationSaveButton As Button
        Public Property DemonstrationCancelButton As Button

        Public Property ServiceSaveButton As Button
        Public Property ServiceCancelButton As Button

        ''' <summary>
        ''' These three are declared with the fully qualified CloudStreet button type, while the other
        ''' buttons use the imported short name.
        ''' </summary>
        Public Property CloseJobButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_ViewTimesheetButton As CloudStreet.WinForms.Controls.Buttons.Button
        Public Property Main_AddJobEngineerButton As CloudStreet.WinForms.Controls.Buttons.Button

        ''' <summary>
        ''' The tab-prefixed underscore names tie each extra button to its tab, matching the
        ''' prefixes of the tab properties above.
        ''' </summary>
        Public Property MachineIssue_AddIssueAction_AddButton As Button
        Public Property Service_JobCompleteButton As Button

        Public Property Service_IssueReportButton As Button

        ''' <summary>
        ''' Each filter combo box is paired with its own label, following the same "_Label" suffix
        ''' convention as the view controls.
        ''' </summary>
        Public Property JobPmService_PMSectionIDFilterComboBox As ComboBox
        Public Property JobPmService_PMSectionIDFilterComboBox_Label As Label

        Public Property Service_JobEngineerIDFilterComboBox As ComboBox
        Public Property Service_JobEngineerIDFilterComboBox_Label As Label

#End Region

#Region "Filter Fields"
        ''' <summary>
        ''' Filter values are nullable (System.Nullable(Of Integer) and Integer? are the same type),
        ''' so Nothing marks a filter that is not set. String filters also default to Nothing.
        ''' </summary>
        Public Property ClientID As System.Nullable(Of Integer)
        Public Property GeneralComments As String
        ''' <summary>
        ''' These Boolean? flags have three states: True, False, or Nothing for not set. Treating
        ''' Nothing as False would lose the unset case.
        ''' </summary>
        Public Property IsJobClosed As Boolean?
        Public Property IsNewPMService As Boolean?
        Public Property IsNotClosed As Boolean?
        Public Property IsNotCompleteAndPMService As Boolean?
        Public Property IsNotCompleteAndService As Boolean?
        Public Property JobClosedByUID As Integer?
        ''' <summary>
        ''' Closing details are kept separately as the user ID and the date, both nullable, so an
        ''' open job can leave both Nothing.
        ''' </summary>
        Public Property JobClosedDate As Date?
        Public Property JobID As System.Nullable(Of Integer)
        Public Property JobNumber As System.Nullable(Of Integer)
        Public Property JobStatusID As System.Nullable(Of Integer)
        Public Property JobTypeID As System.Nullable(Of Integer)
        ''' <summary>
        ''' These Machine* strings share their name stems with the view text boxes further down,
        ''' such as COANoTextBox and LadderTextBox, but nothing here copies values between them.
        ''' </summary>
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

        ''' <summary>
        ''' The warranty range is two independent nullable dates, and nothing here checks that the
        ''' start date comes before the end date.
        ''' </summary>
        Public Property TrafficLightID As System.Nullable(Of Integer)
        Public Property WarrantyEndDate As Date?
        Public Property WarrantyStartDate As Date?


        ''' <summary>
        ''' Two separate installation type IDs are kept side by side, one per machine kind, each of
        ''' them nullable.
        ''' </summary>
        Public Property MachineInstallationTypeID_Lathe As Integer?
        Public Property MachineInstallationTypeID_MachiningCentre As Integer?
        Public Property IsNotComplete As Boolean?
        Public Property EngineerUID As Integer?
        Public Property JobEngineerID As System.Nullable(Of Integer)

#End Region

#Region "Vew Fields"

        ''' <summary>
        ''' Every view control has a matching "_Label" property.
        ''' </summary>
        Public Property ClientNameTextBox_Label As Label
        ''' <summary>
        ''' Most view fields are NonMaskedTextBox. The exceptions are the check boxes, the date
        ''' picker and the one masked date-time box.
        ''' </summary>
        Public Property ClientNameTextBox As NonMaskedTextBox
        Public Property ClientOrderNumberTextBox_Label As Label
        Public Property ClientOrderNumberTextBox As NonMaskedTextBox
        Public Property CreatedDateTimeTextBox_Label As Label
        ''' <summary>
        ''' The generic argument is Nullable(Of Date), so this box's value can be Nothing when there
        ''' is no creation time.
        ''' </summary>
        Public Property CreatedDateTimeTextBox As MaskedDateTimeTextBox(Of System.Nullable(Of Date))
        Public Property FullJobNumberTextBox_Label As Label
        Public Property FullJobNumberTextBox As NonMaskedTextBox
        Public Property IsRepairCheckBox_Label As Label
        Public Property IsRepairCheckBox As CheckBox
        Public Property IsSoftwareUpgradeCheckBox_Label As Label
        Public Property IsSoftwareUpgradeCheckBox As CheckBox
        Public Property IsWarrantyCheckBox_Label As Label
        Public Property IsWarrantyCheckBox As CheckBox
        Public Property JobCreatedByUserDisplayNameTextBox_Label As Label
        Public Property JobCreatedByUserDisplayNameTextBox As NonMaskedTextBox
        Public Property JobDateDatePicker_Label As Label
        Public Property JobDateDatePicker As DatePicker
        Public Property JobStatusNameTextBox_Label As Label
        Public Property JobStatusNameTextBox As NonMaskedTextBox
        Public Property JobTypeNameTextBox_Label As Label
        Public Property JobTypeNameTextBox As NonMaskedTextBox
        ''' <summary>
        ''' From here down, the machine detail boxes follow the same control-and-label pairing as
        ''' the job fields above them.
        ''' </summary>
        Public Property MachineControlSystemNameTextBox_Label As Label
        Public Property MachineControlSystemNameTextBox As NonMaskedTextBox
        Public Property MachineFullNameTextBox_Label As Label
        Public Property MachineFullNameTextBox As NonMaskedTextBox
        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox
        Public Property COANoTextBox_Label As Label
        Public Property COANoTextBox As NonMaskedTextBox
        Public Property LadderTextBox_Label As Label
        Public Property LadderTextBox As NonMaskedTextBox
        Public Property MainASoftwareTextBox_Label As Label
        Public Property MainASoftwareTextBox As NonMaskedTextBox
        Public Property MainBSoftwareTextBox_Label As Label
        Public Property MainBSoftwareTextBox As NonMaskedTextBox
        Public Property NCControlUnitTextBox_Label As Label
        Public Property NCControlUnitTextBox As NonMaskedTextBox
        Public Property NCModelTextBox_Label As Label
        Public Property NCModelTextBox As NonMaskedTextBox
#End Region

    End Class

End Namespace
