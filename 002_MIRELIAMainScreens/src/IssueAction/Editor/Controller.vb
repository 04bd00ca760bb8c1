' Connects the editor's buttons and input controls to their BusinessLogic handlers;
' Configuration.Initialise creates it once, after Fields and BusinessLogic exist, so each handler
' is subscribed a single time.
Imports CloudStreet.WinForms.Base
Namespace IssueAction.Editor
	Public Class Controller

		Public Sub New(ByVal config As Configuration)
			With config
				' Handlers are attached here and never removed by this class.
				AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				AddHandler .Fields.ActionDetailsTextBox.TextChanged, AddressOf .BusinessLogic.ActionDetailsTextBox_TextChanged
				AddHandler .Fields.Close_IssueCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.Close_IssueCheckBox_ToggleStateChanged

				AddHandler .Fields.JobIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobIDComboBox_SelectedValueChanged
				AddHandler .Fields.AddedByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AddedByUIDComboBox_SelectedValueChanged

			End With

		End Sub
	End Class
End Namespace
