' Attaches the dialog's Save and Cancel clicks and the engineer combo's value changes to
' BusinessLogic handlers, so Fields and BusinessLogic must exist before this is built.
Namespace JobEngineer.Editor
Public Class Controller

	Public Sub New(ByVal config As Configuration)

		With config
			' Main Save and Cancel Buttons
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

			'Selected Value Changed
			AddHandler .Fields.EngineerUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EngineerUIDComboBox_SelectedValueChanged
		End With

	End Sub

End Class
End Namespace
