' Connects the Save button, Close button and replacement-range combo events to their BusinessLogic
' handlers.
Namespace MachineRange_Merge.Editor
Public Class Controller

    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.NewMachineRangeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewMachineRangeIDComboBox_SelectedValueChanged
        End With
    End Sub

End Class
End Namespace
