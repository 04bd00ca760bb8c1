' Hooks the editor's Save, Close, client selector text and button, title text and machine
' selection events to the matching handlers on the configuration's business-logic object, so the
' Fields controls must already exist when this constructor runs.
Namespace Issue.Editor

Public Class Controller

#Region " Constructors "

    Public Sub New(ByVal config As Configuration)

        With config

            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged

            AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click

            AddHandler .Fields.IssueTitleTextBox.TextChanged, AddressOf .BusinessLogic.IssueTitleTextBox_TextChanged

            AddHandler .Fields.MachineIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineIDComboBox_SelectedValueChanged

        End With

    End Sub

#End Region

End Class

End Namespace
