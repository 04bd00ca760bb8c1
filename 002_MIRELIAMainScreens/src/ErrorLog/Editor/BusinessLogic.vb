Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.Structures

Namespace ErrorLog.Editor
''' <summary>
''' Keys and Close of the read-only error log entry.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' The configuration is only stored here; its Fields and BusinessLogic are read later, when
    ''' keys arrive.
    ''' </summary>
    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Each handled key runs its action and exits, so at most one key action runs per keystroke. F7
    ''' and F8 move focus backward and forward, F11 highlights the Close button, and Alt+C closes
    ''' the entry.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                ' F7 moves focus to the previous control and F8 to the next one.
                If e.KeyCode = Keys.F7 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False) : Exit Sub
                If e.KeyCode = Keys.F8 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True) : Exit Sub

                If e.KeyCode = Keys.F11 Then _cfg.Fields.MainCancelButton.Highlight() : Exit Sub
                ' Because this is a single-line If, the Select, the click and the Exit all belong
                ' to the inner If and run only while the Close button's permission is Enabled.
                If e.Alt And e.KeyCode = Keys.C Then If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then _cfg.Fields.MainCancelButton.Select() : _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing) : Exit Sub
            End With
        Catch f As ScreenDataException
            ' A ScreenDataException passes on its own error details; any other exception is
            ' reported as an unhandled screen exception.
            _cfg.SetAbortAndClose(CInt(f.ErrorType), f.Message, Nothing, f.ParameterText, f.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Both parameters are ignored. The Close button's modal permission is set to Enabled on every
    ''' call.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType = Nothing, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        End With
    End Sub

    Public Sub RefreshState()
        With _cfg.Fields
        End With
    End Sub

    ''' <summary>
    ''' Only the dialog result is set to Cancel; no data is written.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End Sub

End Class
End Namespace
