Namespace EventLog.Editor

    ''' <summary>
    ''' Wires the buttons and the notes of the event dialog to its BusinessLogic.
    ''' </summary>
    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                'Controls
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
            End With
        End Sub

    End Class

End Namespace
