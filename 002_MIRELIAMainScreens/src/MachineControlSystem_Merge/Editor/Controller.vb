' Wires the save and cancel button clicks and the new-ID combo box's selected-value change to
' BusinessLogic handlers, reaching both through the configuration, so Fields and BusinessLogic
' must already exist when this constructor runs.
Namespace MachineControlSystem_Merge.Editor
Public Class Controller

    Public Sub New(ByVal config As Configuration)
        ' *********************************************************************
        ' BIND FIELDS TO OBJECT CONTROL EVENTS
        ' *********************************************************************
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.NewMachineControlSystemIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NewMachineControlSystemIDComboBox_SelectedValueChanged
        End With
    End Sub


End Class

End Namespace
