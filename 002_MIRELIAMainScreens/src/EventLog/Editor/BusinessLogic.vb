Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.Structures

Namespace EventLog.Editor
''' <summary>
''' Keys, the notes edit, Save and Close of one event.
''' </summary>
Public Class BusinessLogic

    ''' <summary>
    ''' Keeps the shared Configuration, through which every handler here reaches Fields, DataBinder
    ''' and the dialog form.
    ''' </summary>
    Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' F12 and F11 only highlight Save and Close, while Alt+S and Alt+C press them, and only while
    ''' that button's current permission is Enabled. So Alt+S on an unedited event does nothing.
    ''' Each matched key exits at once, so later checks do not run.
    ''' </summary>
    Public Sub KeyDown(ByVal e As KeyEventArgs)
        Try
            With _cfg
                ' F7 moves focus to the previous control and F8 to the next one.
                If e.KeyCode = Keys.F7 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False) : Exit Sub
                If e.KeyCode = Keys.F8 Then _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True) : Exit Sub

                If e.KeyCode = Keys.F12 Then _cfg.Fields.MainSaveButton.Highlight() : Exit Sub
                ' Save is selected first, which moves focus to the button before its handler runs,
                ' and the handler checks the permission again itself.
                If e.Alt And e.KeyCode = Keys.S Then If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then _cfg.Fields.MainSaveButton.Select() : _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing) : Exit Sub

                If e.KeyCode = Keys.F11 Then _cfg.Fields.MainCancelButton.Highlight() : Exit Sub
                If e.Alt And e.KeyCode = Keys.C Then If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then _cfg.Fields.MainCancelButton.Select() : _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing) : Exit Sub
            End With
        Catch f As ScreenDataException
            ' A ScreenDataException supplies its own error type and user message, while anything
            ' else is recorded as an unhandled screen error. The Finally passes the screen to
            ' MainForm.ScreenCriticalError once the abort flag is set.
            _cfg.SetAbortAndClose(CInt(f.ErrorType), f.Message, Nothing, f.ParameterText, f.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' An edit marks the dialog dirty, which enables Save.
    ''' </summary>
    Public Sub NotesTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' IsDirty is set before the permission refresh, which is what lets Save become Enabled
            ' and Close be renamed Cancel.
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions()
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Both parameters are ignored, and the result depends only on DataBinder.IsDirty. Example:
    ''' after a load IsDirty is False, so Save is Disabled and Cancel keeps its reset caption. One
    ''' keystroke in Notes makes IsDirty True, Save Enabled and the caption "&amp;Cancel".
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType = Nothing, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields

            ' Save is enabled only while there are unsaved changes.
            If _cfg.DataBinder.IsDirty Then .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            If Not _cfg.DataBinder.IsDirty Then .MainCancelButton.ResetCaption() Else .MainCancelButton.Caption = "&Cancel"
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        End With
    End Sub

    ''' <summary>
    ''' Resets Save's permission state and applies it. Configuration.Refresh calls this right after
    ''' Main_RefreshControlPermissions has chosen the modal type.
    ''' </summary>
    Public Sub RefreshState()
        With _cfg.Fields
            .MainSaveButton.ControlPermissions.ResetState()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' There are two guards. The button must be Enabled, which
            ' Main_RefreshControlPermissions grants only while the notes are dirty, and
            ' Main_PreSave must find an EventLogID.
            If Not .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Exit Sub
            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

            ' A saved dialog closes and returns OK, so the caller reloads its list.
            If _cfg.DataBinder.Main_Save() AndAlso _cfg.IsCloseOnSave Then _cfg.DialogForm.DialogResult = DialogResult.OK
        End With
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Setting DialogResult closes the modal dialog without saving, so unsaved notes are
        ' dropped.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
    End Sub

End Class
End Namespace
