Namespace Part.Editor

    ''' <summary>
    ''' Controller keeps no state and never removes these handlers, so building a second Controller
    ''' with the same config would make each event run its handler twice.
    ''' </summary>
    Public Class Controller

        'Constructor
        Public Sub New(config As Configuration)
            ' config.Fields and config.BusinessLogic must already be set when this constructor
            ' runs, since both are used at once to build the delegates.
            With config
                ' Each handler is attached once per Controller instance.
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                'Controls
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                ' OrderTypeNameTextBox gets no change handler. Only these four inputs and the
                ' checkbox report edits.
                AddHandler .Fields.PartCodeTextBox.TextChanged, AddressOf .BusinessLogic.PartCodeTextBox_TextChanged
                ' TextChanged handlers can also fire when these boxes are filled from code, not
                ' only when the user types.
                AddHandler .Fields.PartDetailsTextBox.TextChanged, AddressOf .BusinessLogic.PartDetailsTextBox_TextChanged
                AddHandler .Fields.PartNameTextBox.TextChanged, AddressOf .BusinessLogic.PartNameTextBox_TextChanged
                AddHandler .Fields.PartRemarksTextBox.TextChanged, AddressOf .BusinessLogic.PartRemarksTextBox_TextChanged
            End With

        End Sub

    End Class

End Namespace
