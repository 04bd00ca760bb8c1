Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace RemoteServer.List

    ''' <summary>
    ''' Event handlers for the remote servers list. Every handler reads and changes screen state
    ''' only through the configuration passed to the constructor.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' The handlers reach the grid, the data binder and the abort state through this
        ''' configuration.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Opens the remote server editor for a new server; the list reloads after a save.
        ''' </summary>
        Public Sub ADDREMOTESERVERBUTTON_Click(sender As Object, e As EventArgs)
            ' The spawn parameters carry no RemoteServerID, so HasSpawnCallValue stays False.
            Dim result As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.RemoteServer.Editor.Configuration), New MIRELIA.Main.Screens.RemoteServer.Editor.SpawnParameters())

            ' A cancelled dialog still causes a refresh when the result reports row-version
            ' validation.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                _cfg.Refresh()
            End If
        End Sub

        ''' <summary>
        ''' Only F11 and Alt+C are checked, and both just leave. Any exception is turned into an
        ''' abort-and-close state.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' F11 and Alt+C are left to a handler further up the chain.
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    End If

                    ' And evaluates both operands, so Alt alone or C alone does not match.
                    If (e.Alt And e.KeyCode = Keys.C) Then
                        Exit Sub
                    End If
                End With
            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                ' A ScreenDataException passes its own error type, message and texts on to the
                ' abort state.
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Finally also runs after a normal exit or Exit Sub, so a flag that is already set
                ' is reported here too.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, Nothing, "KeyDown")
            End Try
        End Sub

        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            ' The grid is initialised on first use, before either the early exit or the refresh.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' The data is fetched again unless the screen is initialised, the grid is clean and the
            ' cached data is still valid.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub

            ' Reloads the grid data; only then is the grid's dependency permission set to Enabled.
            _cfg.DataBinder.Refresh_Grid()

            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End Sub

        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            Try
                With _cfg.Fields
                    Select Case buttonName
                        Case GRID_EDITREMOTESERVERBUTTON
                            ' A row with no RemoteServerID is ignored, and no dialog opens.
                            If row.Value(Fields.Grid_Columns.RemoteServerID) Is Nothing Then Exit Sub

                            ' Passing the row's ID sets HasSpawnCallValue to True in the spawn
                            ' parameters.
                            Dim result As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.RemoteServer.Editor.Configuration), New MIRELIA.Main.Screens.RemoteServer.Editor.SpawnParameters() With {.RemoteServerID = row.Value(Fields.Grid_Columns.RemoteServerID)})

                            ' Same refresh rule as adding: refresh unless cancelled without
                            ' row-version validation.
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If
                    End Select
                End With
            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, Nothing, "Grid_ButtonClick")
            End Try
        End Sub

        ''' <summary>
        ''' A double-click edits the row when the edit button could be used.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            ' The row opens when the edit button is Enabled, or when it is ReadOnly, not a data
            ' action and not modal. It then goes through the same path as clicking the button.
            If Fields.Grid_Columns.EditRemoteServerButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled OrElse
              (Fields.Grid_Columns.EditRemoteServerButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly AndAlso
               Fields.Grid_Columns.EditRemoteServerButton.IsDataAction = False AndAlso
               Fields.Grid_Columns.EditRemoteServerButton.ControlPermissions.IsModal = False) Then
                Grid_ButtonClick(sender, GRID_EDITREMOTESERVERBUTTON, row)
            End If
        End Sub

    End Class

End Namespace
