Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace ErrorLog.List

    ''' <summary>
    ''' Event handlers for the error log list. Every handler reads and changes screen state
    ''' only through the configuration passed to the constructor.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Screen configuration that every handler reads; Fields, DataBinder, the filter and
        ''' initialisation flags and the abort state are all reached through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Handles three keys itself: F4 highlights a filter panel button, and Alt+F and Alt+L
        ''' press Filter and Clear. Any other key falls through with nothing done. A
        ''' ScreenDataException keeps its own error type, message, parameter text and user message;
        ''' any other exception is recorded as ScreenUnhandledException along with the exception
        ''' itself.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)
            Try
                With _cfg
                    ' F11 and Alt+C are left to a handler further up the chain.
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    End If

                    ' VB gives = higher precedence than And, so this reads as e.Alt And (KeyCode =
                    ' C); And on Booleans evaluates both sides.
                    If (e.Alt And e.KeyCode = Keys.C) Then
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' F4 highlights whichever button would change the filter panel's state.
                        If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub

                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' Acts only when Filter's current permission is Enabled. Focus moves to
                        ' the button first, then its handler runs with Nothing for sender and
                        ' args, which that handler does not read.
                        If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                            _cfg.Fields.FilterPanelFilterButton.Select()
                            _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub

                    ElseIf e.Alt And e.KeyCode = Keys.L Then
                        ' Clear follows the same pattern: nothing happens unless its current
                        ' permission is Enabled.
                        If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                            _cfg.Fields.FilterPanelClearButton.Select()
                            _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Finally runs even when no exception was thrown, so an abort flag set by any
                ' method called above is also reported, with this handler's name.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, Nothing, "KeyDown")
            End Try
        End Sub

        ''' <summary>
        ''' Initialises the grid on first use, then reloads its data only when the condition below
        ''' allows it.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            ' Initialise runs only while the grid reports IsInitialised as False, so later calls
            ' skip it.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' The data is fetched again unless the screen is initialised, the grid is clean and the
            ' cached data is still valid.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub

            _cfg.DataBinder.Refresh_Grid()

            ' The dependency permission is set to Enabled only after a reload; on the early exit
            ' above it is left as it was.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End Sub

        ''' <summary>
        ''' Only GRID_EDITERRORLOGBUTTON is handled; any other button name leaves the Select Case
        ''' with nothing done. Errors take the same abort path as in KeyDown.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            Try
                With _cfg.Fields
                    Select Case buttonName
                        Case GRID_EDITERRORLOGBUTTON
                            ' A row without an ErrorLogID opens nothing.
                            If row.Value(Fields.Grid_Columns.ErrorLogID) Is Nothing Then Exit Sub

                            ' The entry opens read-only; the list stays as it was.
                            CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.ErrorLog.Editor.Configuration), New MIRELIA.Main.Screens.ErrorLog.Editor.SpawnParameters() With {.ErrorLogID = row.Value(Fields.Grid_Columns.ErrorLogID)})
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
            ' Runs the edit when the button is Enabled, or when it is ReadOnly and is neither a
            ' data action nor modal; any other permission ignores the double-click. The edit goes
            ' through Grid_ButtonClick, so its ErrorLogID check and error handling apply here too.
            If Fields.Grid_Columns.EditErrorLogButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled OrElse
              (Fields.Grid_Columns.EditErrorLogButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly AndAlso
               Fields.Grid_Columns.EditErrorLogButton.IsDataAction = False AndAlso
               Fields.Grid_Columns.EditErrorLogButton.ControlPermissions.IsModal = False) Then
                Grid_ButtonClick(sender, GRID_EDITERRORLOGBUTTON, row)
            End If
        End Sub

        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Cached grid data is dropped so that the results follow the current filters.
                Grid_DATA.CacheItem = Nothing
                ' The flag is set before Refresh, so it is already True when the reload runs;
                ' sender and e are never read, which lets KeyDown pass Nothing for both.
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Resets every filter and reloads. Afterwards, for example, From shows today's date, while
        ''' both the error type and To are Nothing.
        ''' </summary>
        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' SpawnParameters is replaced by a new default instance, so values the screen was
                ' opened with no longer apply.
                _cfg.SpawnParameters = New SpawnParameters()
                .ErrorTypeIDFilterComboBox.SelectedValue = Nothing
                .FromDateFilterDatePicker.Value = Date.Today
                .ToDateFilterDatePicker.Value = Nothing
                ' Reset before Refresh so the reload does not count as a Filter click.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Collapses the filter panel, passing whether content is showing, then moves focus forward
        ''' from the first child of the CONTENT_PANEL panel. The CType expects that panel to be a
        ''' TableLayoutPanel, and a panel of any other type makes it throw.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Expanding sends focus to the first filter, whereas collapsing sends it into the content
        ''' panel.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' A filter change makes the cached grid data stale and, once the screen is showing, hides
        ''' the list until Filter is pressed.
        ''' </summary>
        Public Sub ErrorTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Filter's modal permission follows Filters_IsValid on every change: Enabled
                    ' when the filters pass and Disabled otherwise.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    ' The cache is dropped even before the screen is initialised; only the flag
                    ' reset and the hiding wait for IsInitialised.
                    Grid_DATA.CacheItem = Nothing

                    ' Before IsInitialised is True, the Filter flag and the content panel are left
                    ' alone, so earlier changes do not hide the content.
                    If (_cfg.IsInitialised) Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, Nothing, "ErrorTypeIDFilterComboBox_SelectedValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' A filter change makes the cached grid data stale and, once the screen is showing, hides
        ''' the list until Filter is pressed.
        ''' </summary>
        Public Sub FromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' Same validity rule as in the error type handler; the combo box and both date
                    ' pickers share it, so a change in any one of them can disable Filter.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If (_cfg.IsInitialised) Then
                        ' Clearing IsFilterButtonClicked here makes the list count as unfiltered
                        ' until the next Filter click.
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' The name passed to ScreenCriticalError identifies this handler as the one that
                ' failed.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, Nothing, "FromDateFilterDatePicker_ValueChanged")
            End Try
        End Sub

        ''' <summary>
        ''' A filter change makes the cached grid data stale and, once the screen is showing, hides
        ''' the list until Filter is pressed.
        ''' </summary>
        Public Sub ToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' This is the third copy of the filter change logic, so a change to the rule
                    ' must be made in all three handlers.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing

                    If (_cfg.IsInitialised) Then
                        _cfg.IsFilterButtonClicked = False
                        ' The content panel is hidden after the flag is cleared, and both steps
                        ' are skipped until the screen is initialised.
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, Nothing, "ToDateFilterDatePicker_ValueChanged")
            End Try
        End Sub

    End Class

End Namespace
