' Holds references to the labelled input controls and grids of a job details screen as
' auto-implemented properties, in one part of the partial Fields class that implements IFields. No
' member here runs logic, and each property starts as Nothing until something assigns it. Most
' inputs come in pairs: a control, plus a property with the same name and a _Label suffix for its
' caption.
Namespace Job.Details
Partial Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' The _Label suffix ties a caption to its control by name only, so renaming one side without
    ''' the other loses that visible pairing.
    ''' </summary>
    Public Property NCSerialNoTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label

    Public Property NCSerialNoTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property OEMNoTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label
    Public Property OEMNoTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Each check box here and below is typed as CheckBoxes.CheckBox, while the free-text fields
    ''' use NonMaskedTextBox.
    ''' </summary>
    Public Property IsCompleteCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsCompleteCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox


    Public Property AcceptanceEngineerTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label

    Public Property AcceptanceEngineerTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property CustomerRemarksTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label

    Public Property CustomerRemarksTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property EngineerRemarksTextBox_Label() As CloudStreet.WinForms.Controls.Labels.Label

    Public Property EngineerRemarksTextBox() As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property IsMachineFullyOperationalCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsMachineFullyOperationalCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property IsSafetyFunctionsOperationalCheckBox_Label() As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IsSafetyFunctionsOperationalCheckBox() As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property ReportIssueDateDatePicker_Label() As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' The only date input in this part, typed as a DatePicker rather than a text box.
    ''' </summary>
    Public Property ReportIssueDateDatePicker() As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker

    Public Property AcceptanceCustomerContactIDComboBox_Label() As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' A ComboBox for a value named as an ID, unlike the free-text engineer field above it.
    ''' </summary>
    Public Property AcceptanceCustomerContactIDComboBox() As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    Public Property TimesheetSummaryGrid() As CloudStreet.WinForms.Controls.Grids.Grid

    Public Property TimesheetSummaryGrid_Label() As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Unlike the timesheet grid, this grid and the next three have no _Label property alongside
    ''' them.
    ''' </summary>
    Public Property JobPmServiceGrid() As CloudStreet.WinForms.Controls.Grids.Grid

    Public Property JobCheckList_ItemsCheckedGrid() As CloudStreet.WinForms.Controls.Grids.Grid

    Public Property MachineInstallation_LatheGrid() As CloudStreet.WinForms.Controls.Grids.Grid

    Public Property MachineInstallation_MachiningCentreGrid() As CloudStreet.WinForms.Controls.Grids.Grid

       
    Public Property AdditionalDemoItemGrid() As CloudStreet.WinForms.Controls.Grids.Grid

    Public Property AdditionalDemoItemGrid_Label() As CloudStreet.WinForms.Controls.Labels.Label


    Public Property JobCheckList_ItemsDemonstratedGrid() As CloudStreet.WinForms.Controls.Grids.Grid

    Public Property JobCheckList_ItemsDemonstratedGrid_Label() As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Declared without empty parentheses; in Visual Basic both forms declare the same
    ''' parameterless auto-property.
    ''' </summary>
    Public Property JobOperatorGrid As CloudStreet.WinForms.Controls.Grids.Grid

    Public Property JobOperatorGrid_Label As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Like the grids above that lack one, this last grid has no _Label companion.
    ''' </summary>
    Public Property MachineIssueGrid As CloudStreet.WinForms.Controls.Grids.Grid
End Class
End Namespace
