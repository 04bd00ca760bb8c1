' Connects the editor's buttons, client selector, date picker and combo boxes to the matching
' BusinessLogic handlers when a Controller is constructed.
Namespace Job.Editor
Public Class Controller

	Public Sub New(config As Configuration)

		' Requires config.Fields and config.BusinessLogic to exist already. Each new Controller
		' adds another set of handlers, so a second one on the same fields would make every
		' handler fire twice.
		With config

			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

			AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
			AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
			AddHandler .Fields.JobDateDatePicker.ValueChanged, AddressOf .BusinessLogic.JobDateDatePicker_ValueChanged
			AddHandler .Fields.JobDateDatePicker.Validated, AddressOf .BusinessLogic.JobDateDatePicker_Validated
			AddHandler .Fields.JobTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobTypeIDComboBox_SelectedValueChanged
			AddHandler .Fields.MachineIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineIDComboBox_SelectedValueChanged
		End With

	End Sub

End Class
End Namespace
