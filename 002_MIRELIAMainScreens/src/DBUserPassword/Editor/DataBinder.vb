Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace DBUserPassword.Editor
    ''' <summary>
    ''' Checks the current password and saves the new one for the current user through
    ''' DBUserPassword, which also changes the password of the user's account.
    ''' </summary>
    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared by RefreshControls and again after a successful save; nothing in this class sets
        ''' it to True.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub RefreshControls()
            With _cfg.Fields
                ' Events are suppressed while the three boxes are blanked, so the TextChanged
                ' handlers that Controller wires to BusinessLogic do not fire for the reset.
                WFSV.IsSuppressEvents = True
                .CurrentPasswordTextBox.Value = Nothing
                .NewPasswordTextBox.Value = Nothing
                .ConfirmPasswordTextBox.Value = Nothing
                WFSV.IsSuppressEvents = False
                IsDirty = False
            End With
        End Sub

        Public Sub SetControlInitialValues()
        End Sub

        Public Function GetScreenSubTitle() As String
            ' The header subtitle shows the logged-in user's display name.
            Return WFSV.CurrentUser.DisplayName
        End Function

        ''' <summary>
        ''' The current password must open the user's account, and the new one must be typed the
        ''' same twice.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                ' Every failed check is collected here and shown in a single message, one per
                ' line, rather than stopping at the first failure.
                Dim errors As New List(Of String)
                ' The server, database and user name come from the data layer's current
                ' credentials; only the password comes from the dialog.
                Dim credentials As AppDBCredentials = APSV.DataLayer.DBConnection.AppDbCredentials

                Using connection As New Connection
                    ' The current password is checked by trying to open a connection with it, and
                    ' a failed open adds the error. The connection is closed and then disposed by
                    ' Using in both cases.
                    If Not connection.OpenConn(credentials.Server, credentials.Database, credentials.UserName, .CurrentPasswordTextBox.Value) Then errors.Add("The current password is not correct.")
                    connection.CloseConn()
                End Using
                ' An empty new password reports only that it is missing. The match check runs only
                ' when a new password is present, so new "abc" with an empty confirmation gives
                ' the mismatch error.
                If String.IsNullOrEmpty(.NewPasswordTextBox.Value) Then
                    errors.Add("Please enter the new password.")
                ElseIf .NewPasswordTextBox.Value <> .ConfirmPasswordTextBox.Value Then
                    errors.Add("The new password and its confirmation do not match.")
                End If

                If errors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors))
                ' Returns True only when no check failed. For example, a wrong current password
                ' and an empty new password show two lines and return False.
                Return errors.Count = 0
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' Saves the typed new password for the current user's ID.
                Dim result As ProcResult = APSV.DataLayer.DBUserPassword.Save(WFSV.CurrentUser.UserID, .NewPasswordTextBox.Value, Nothing)

                If result.Success Then
                    ' The data layer connects with the new password from now on.
                    APSV.DataLayer.DBConnection.AppDbCredentials.Password = .NewPasswordTextBox.Value
                    IsDirty = False
                Else
                    ' Only non-validation failures are logged, but the user sees the message for
                    ' every failure.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    MessageBoxHelper.ShowOK(result.UserErrorMessage)
                End If

                Return result.Success
            End With
        End Function

    End Class
End Namespace
