' Connects the password editor's Save and Cancel clicks and the text changes of its current, new
' and confirm password boxes to BusinessLogic handlers, so Fields and BusinessLogic must already
' exist on the passed Configuration.
Namespace DBUserPassword.Editor
    Public Class Controller
        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.CurrentPasswordTextBox.TextChanged, AddressOf .BusinessLogic.CurrentPasswordTextBox_TextChanged
                AddHandler .Fields.NewPasswordTextBox.TextChanged, AddressOf .BusinessLogic.NewPasswordTextBox_TextChanged
                AddHandler .Fields.ConfirmPasswordTextBox.TextChanged, AddressOf .BusinessLogic.ConfirmPasswordTextBox_TextChanged
            End With
        End Sub
    End Class
End Namespace
