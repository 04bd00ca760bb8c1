Imports CloudStreet.WinForms.Helpers

Namespace Login_Full.Editor
    ''' <summary>
    ''' Screen logic for the login dialog.
    ''' </summary>
    Public Class BusinessLogic
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub

        ''' <summary>
        ''' Both fields are required. A login the server refuses shows the server's message and
        ''' the dialog stays open for another try.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                If .UserNameTextBox.Value Is Nothing OrElse .PasswordTextBox.Value Is Nothing Then
                    MessageBoxHelper.ShowOK("Please enter your user name and password.")
                    _cfg.SelectInitialControl()
                    Exit Sub
                End If

                Dim refusal As String = Global.MIRELIA.Main.Program.LogIn(.UserNameTextBox.Value, .PasswordTextBox.Value)
                If refusal IsNot Nothing Then
                    MessageBoxHelper.ShowOK(refusal)
                    .PasswordTextBox.Value = Nothing
                    _cfg.SelectInitialControl()
                    Exit Sub
                End If

                _cfg.DialogForm.DialogResult = DialogResult.OK
            End With
        End Sub

        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
        End Sub

    End Class
End Namespace
