Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Grids
Imports MIRELIA.Common.Models.Job
Imports RalnoRo.WinForms.Interfaces

Namespace Job.Details

    Partial Public Class Fields
        Implements IFields

#Region "Interface Fields"

        ''' <summary>
        ''' Every property here is a plain auto-property, and this class creates none of the
        ''' controls. Each reference stays Nothing until some other code assigns it, so reading a
        ''' control before the screen is built gives a null reference.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label
        Public Property HeaderPanelSubTitleLabel As Label
        Public Property HeaderPanelUserInfoLabel As Label

        ''' <summary>
        ''' Nullable, so an unassigned screen id is Nothing rather than 0.
        ''' </summary>
        Public Property AppScreenID As Integer?

        ''' <summary>
        ''' The tab strip that will contain the tabs
        ''' </summary>
        Public Property Tabs As TabStrip

        ''' <summary>
        ''' MachineIssueTab is the only tab here without a Save and Cancel button pair. Its one
        ''' action is MachineIssue_AddIssueAction_AddButton.
        ''' </summary>
        Public Property MainTab As Tab
        Public Property MachineTab As Tab
        Public Property JobPmServiceTab As Tab
        Public Property InstallationTab As Tab
        Public Property DemonstrationTab As Tab
        Public Property MachineIssueTab As Tab
        Public Property ServiceTab As Tab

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
        ''' These three are declared with the fully qualified RalnoRo button type, while the other
        ''' buttons use the imported short name.
        ''' </summary>
        Public Property CloseJobButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property Main_ViewTimesheetButton As RalnoRo.WinForms.Controls.Buttons.Button
        Public Property Main_AddJobEngineerButton As RalnoRo.WinForms.Controls.Buttons.Button

        Public Property MachineIssue_AddIssueAction_AddButton As Button
        Public Property Service_JobCompleteButton As Button

        Public Property Service_IssueReportButton As Button

        ''' <summary>
        ''' Each filter combo box is paired with a label property of the same name plus "_Label".
        ''' Keep the pair together when adding or renaming.
        ''' </summary>
        Public Property JobPmService_PMSectionIDFilterComboBox As ComboBox
        Public Property JobPmService_PMSectionIDFilterComboBox_Label As Label

        Public Property Service_JobEngineerIDFilterComboBox As ComboBox
        Public Property Service_JobEngineerIDFilterComboBox_Label As Label

#End Region

#Region "Filter Fields"
        ''' <summary>
        ''' All filter values are nullable, so a value that was never set stays Nothing instead of
        ''' defaulting to 0, False or a minimum date.
        ''' </summary>
        Public Property ClientID As System.Nullable(Of Integer) Implements IFields.ClientID
        ''' <summary>
        ''' String properties default to Nothing, not an empty string.
        ''' </summary>
        Public Property GeneralComments As String Implements IFields.GeneralComments
        ''' <summary>
        ''' IsJobClosed and IsNotClosed are separate values. Nothing in this class keeps them
        ''' opposite to each other, so both can be True, False or Nothing together.
        ''' </summary>
        Public Property IsJobClosed As Boolean? Implements IFields.IsJobClosed
        Public Property IsNewPMService As Boolean? Implements IFields.IsNewPMService
        Public Property IsNotClosed As Boolean? Implements IFields.IsNotClosed
        ''' <summary>
        ''' The IsNotComplete variants are also independent flags. Setting one does not change
        ''' IsNotComplete or the others.
        ''' </summary>
        Public Property IsNotCompleteAndPMService As Boolean? Implements IFields.IsNotCompleteAndPMService
        Public Property IsNotCompleteAndService As Boolean? Implements IFields.IsNotCompleteAndService
        Public Property JobClosedByUID As Integer? Implements IFields.JobClosedByUID
        Public Property JobClosedDate As Date? Implements IFields.JobClosedDate
        Public Property JobID As System.Nullable(Of Integer) Implements IFields.JobID
        Public Property JobNumber As System.Nullable(Of Integer) Implements IFields.JobNumber
        Public Property JobStatusID As System.Nullable(Of Integer) Implements IFields.JobStatusID
        Public Property JobTypeID As System.Nullable(Of Integer) Implements IFields.JobTypeID
        Public Property MachineCOANo As String Implements IFields.MachineCOANo
        Public Property MachineID As System.Nullable(Of Integer) Implements IFields.MachineID
        Public Property MachineLadder As String Implements IFields.MachineLadder
        Public Property MachineMainASoftware As String Implements IFields.MachineMainASoftware
        Public Property MachineMainBSoftware As String Implements IFields.MachineMainBSoftware
        Public Property MachineNCControlUnit As String Implements IFields.MachineNCControlUnit
        Public Property MachineNCModel As String Implements IFields.MachineNCModel
        Public Property MachineNCSerialNo As String Implements IFields.MachineNCSerialNo
        Public Property MachineOEMNo As String Implements IFields.MachineOEMNo
        Public Property SubtitleText As String Implements IFields.SubtitleText

        Public Property TrafficLightID As System.Nullable(Of Integer) Implements IFields.TrafficLightID
        ''' <summary>
        ''' Nothing here checks that WarrantyStartDate comes on or before WarrantyEndDate. Either
        ''' one can also be set while the other is Nothing.
        ''' </summary>
        Public Property WarrantyEndDate As Date? Implements IFields.WarrantyEndDate
        Public Property WarrantyStartDate As Date? Implements IFields.WarrantyStartDate


        ''' <summary>
        ''' Lathe and machining-centre installation type ids are held separately, and either or both
        ''' can be Nothing.
        ''' </summary>
        Public Property MachineInstallationTypeID_Lathe As Integer? Implements IFields.MachineInstallationTypeID_Lathe
        Public Property MachineInstallationTypeID_MachiningCentre As Integer? Implements IFields.MachineInstallationTypeID_MachiningCentre
        Public Property IsNotComplete As Boolean? Implements IFields.IsNotComplete
        Public Property EngineerUID As Integer? Implements IFields.EngineerUID
        Public Property JobEngineerID As System.Nullable(Of Integer) Implements IFields.JobEngineerID

#End Region

#Region "Vew Fields"

        ''' <summary>
        ''' Every view control has a matching "_Label" property, and both members of each pair are
        ''' declared in IFields.
        ''' </summary>
        Public Property ClientNameTextBox_Label As Label Implements IFields.ClientNameTextBox_Label
        Public Property ClientNameTextBox As NonMaskedTextBox Implements IFields.ClientNameTextBox
        Public Property ClientOrderNumberTextBox_Label As Label Implements IFields.ClientOrderNumberTextBox_Label
        Public Property ClientOrderNumberTextBox As NonMaskedTextBox Implements IFields.ClientOrderNumberTextBox
        Public Property CreatedDateTimeTextBox_Label As Label Implements IFields.CreatedDateTimeTextBox_Label
        ''' <summary>
        ''' The value type is Date?, so this box can stand for the absence of a creation date rather
        ''' than forcing a default date.
        ''' </summary>
        Public Property CreatedDateTimeTextBox As MaskedDateTimeTextBox(Of System.Nullable(Of Date)) Implements IFields.CreatedDateTimeTextBox
        Public Property FullJobNumberTextBox_Label As Label Implements IFields.FullJobNumberTextBox_Label
        Public Property FullJobNumberTextBox As NonMaskedTextBox Implements IFields.FullJobNumberTextBox
        Public Property IsRepairCheckBox_Label As Label Implements IFields.IsRepairCheckBox_Label
        Public Property IsRepairCheckBox As CheckBox Implements IFields.IsRepairCheckBox
        Public Property IsSoftwareUpgradeCheckBox_Label As Label Implements IFields.IsSoftwareUpgradeCheckBox_Label
        Public Property IsSoftwareUpgradeCheckBox As CheckBox Implements IFields.IsSoftwareUpgradeCheckBox
        Public Property IsWarrantyCheckBox_Label As Label Implements IFields.IsWarrantyCheckBox_Label
        Public Property IsWarrantyCheckBox As CheckBox Implements IFields.IsWarrantyCheckBox
        Public Property JobCreatedByUserDisplayNameTextBox_Label As Label Implements IFields.JobCreatedByUserDisplayNameTextBox_Label
        Public Property JobCreatedByUserDisplayNameTextBox As NonMaskedTextBox Implements IFields.JobCreatedByUserDisplayNameTextBox
        Public Property JobDateDatePicker_Label As Label Implements IFields.JobDateDatePicker_Label
        Public Property JobDateDatePicker As DatePicker Implements IFields.JobDateDatePicker
        Public Property JobStatusNameTextBox_Label As Label Implements IFields.JobStatusNameTextBox_Label
        Public Property JobStatusNameTextBox As NonMaskedTextBox Implements IFields.JobStatusNameTextBox
        Public Property JobTypeNameTextBox_Label As Label Implements IFields.JobTypeNameTextBox_Label
        Public Property JobTypeNameTextBox As NonMaskedTextBox Implements IFields.JobTypeNameTextBox
        Public Property MachineControlSystemNameTextBox_Label As Label Implements IFields.MachineControlSystemNameTextBox_Label
        Public Property MachineControlSystemNameTextBox As NonMaskedTextBox Implements IFields.MachineControlSystemNameTextBox
        Public Property MachineFullNameTextBox_Label As Label Implements IFields.MachineFullNameTextBox_Label
        Public Property MachineFullNameTextBox As NonMaskedTextBox Implements IFields.MachineFullNameTextBox
        Public Property NotesTextBox_Label As Label Implements IFields.NotesTextBox_Label
        Public Property NotesTextBox As NonMaskedTextBox Implements IFields.NotesTextBox
        Public Property COANoTextBox_Label As Label Implements IFields.COANoTextBox_Label
        Public Property COANoTextBox As NonMaskedTextBox Implements IFields.COANoTextBox
        Public Property LadderTextBox_Label As Label Implements IFields.LadderTextBox_Label
        Public Property LadderTextBox As NonMaskedTextBox Implements IFields.LadderTextBox
        Public Property MainASoftwareTextBox_Label As Label Implements IFields.MainASoftwareTextBox_Label
        Public Property MainASoftwareTextBox As NonMaskedTextBox Implements IFields.MainASoftwareTextBox
        Public Property MainBSoftwareTextBox_Label As Label Implements IFields.MainBSoftwareTextBox_Label
        Public Property MainBSoftwareTextBox As NonMaskedTextBox Implements IFields.MainBSoftwareTextBox
        Public Property NCControlUnitTextBox_Label As Label Implements IFields.NCControlUnitTextBox_Label
        Public Property NCControlUnitTextBox As NonMaskedTextBox Implements IFields.NCControlUnitTextBox
        Public Property NCModelTextBox_Label As Label Implements IFields.NCModelTextBox_Label
        Public Property NCModelTextBox As NonMaskedTextBox Implements IFields.NCModelTextBox
#End Region

    End Class

End Namespace
