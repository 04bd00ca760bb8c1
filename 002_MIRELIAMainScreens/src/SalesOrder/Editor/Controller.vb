Namespace SalesOrder.Editor
Public Class Controller

	Public Sub New(ByVal config As Configuration)

		With config
			' Each handler binds to the BusinessLogic instance the configuration returns at this
			' moment, so Fields and BusinessLogic must already exist. Nothing here removes
			' handlers, so a second Controller on the same configuration would wire every event
			' twice.
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

			AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
			AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click

			AddHandler .Fields.OrderTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OrderTypeIDComboBox_SelectedValueChanged
		End With

	End Sub

End Class
End Namespace
