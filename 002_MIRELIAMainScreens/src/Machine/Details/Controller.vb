' Connects the machine details screen's control events to handler methods on its BusinessLogic,
' doing all the wiring in the constructor. It reads the Fields and BusinessLogic properties of the
' Configuration it is given, so both must already exist; Configuration.Initialise creates it after
' them and only once.
Namespace Machine.Details

    Public Class Controller

        ''' <summary>
        ''' No handlers are removed here, so building a second Controller on the same Fields would
        ''' attach every handler again and each event would run its handler twice.
        ''' </summary>
        Public Sub New(config As Configuration)

            With config

                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                AddHandler .Fields.ViewAncillaryEquipmentButton.Click, AddressOf .BusinessLogic.VIEWANCILLARYEQUIPMENTBUTTON_Click
                AddHandler .Fields.ViewSparePartButton.Click, AddressOf .BusinessLogic.VIEWSPAREPARTBUTTON_Click
                AddHandler .Fields.ViewIssueButton.Click, AddressOf .BusinessLogic.VIEWISSUEBUTTON_Click
                AddHandler .Fields.ViewJobButton.Click, AddressOf .BusinessLogic.VIEWJOBBUTTON_Click

                AddHandler .Fields.EditMachineButton.Click, AddressOf .BusinessLogic.EDITMACHINEBUTTON_Click
                AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
                AddHandler .Fields.Main_EditSupplierButton.Click, AddressOf .BusinessLogic.MAIN_EDITSUPPLIERBUTTON_Click

                ' Combo boxes report SelectedValueChanged, date pickers ValueChanged, and text
                ' boxes and the supplier selector TextChanged, so each kind of edit reaches its
                ' own BusinessLogic handler.
                AddHandler .Fields.DefaultEngineerUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultEngineerUIDComboBox_SelectedValueChanged
                AddHandler .Fields.InstallationPackTextBox.TextChanged, AddressOf .BusinessLogic.InstallationPackTextBox_TextChanged
                AddHandler .Fields.InstallationPackSentDateDatePicker.ValueChanged, AddressOf .BusinessLogic.InstallationPackSentDateDatePicker_ValueChanged
                AddHandler .Fields.MachineControlSystemIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineControlSystemIDComboBox_SelectedValueChanged
                AddHandler .Fields.MazakPOTextBox.TextChanged, AddressOf .BusinessLogic.MazakPOTextBox_TextChanged
                AddHandler .Fields.SpecificationDetailsTextBox.TextChanged, AddressOf .BusinessLogic.SpecificationDetailsTextBox_TextChanged
                AddHandler .Fields.SupplierIDSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDSelector_TextChanged
                ' A click on the supplier selector's button goes to a separate handler from
                ' changes to its text.
                AddHandler .Fields.SupplierIDSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDSelectorButton_Click
                AddHandler .Fields.WarrantyEndDateDatePicker.ValueChanged, AddressOf .BusinessLogic.WarrantyEndDateDatePicker_ValueChanged
                AddHandler .Fields.WarrantyPeriodTextBox.TextChanged, AddressOf .BusinessLogic.WarrantyPeriodTextBox_TextChanged
                AddHandler .Fields.WarrantyStartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.WarrantyStartDateDatePicker_ValueChanged

            End With

        End Sub

    End Class

End Namespace
