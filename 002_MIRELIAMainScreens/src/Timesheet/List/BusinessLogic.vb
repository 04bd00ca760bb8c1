' Drives a timesheet list screen: a filter panel (client, machine, job number, engineer, date
' range), a grid of timesheets, dialogs that add or edit a timesheet, and keyboard shortcuts.
' Handlers reach controls, the data binder and refresh through the configuration object, and the
' grid is reloaded by clearing the Grid_DATA cache and calling Refresh on that configuration. Each
' filter change handler re-checks whether the filter button may be used and drops the cached grid
' data. Once the screen is initialised, such a handler also clears IsFilterButtonClicked and hides
' the content panel, which stays hidden until a later refresh. Failures in key and change handlers
' set an abort-and-close state, which the Finally blocks raise as a critical screen error.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Timesheet.List
Public Class BusinessLogic

#Region " Fields "

    ''' <summary>
    ''' Screen configuration through which handlers reach Fields, DataBinder, refresh, focus helpers
    ''' and the abort-and-close state.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "

    ''' <summary>
    ''' No null check is made, so a Nothing configuration fails on the first handler that touches
    ''' it.
    ''' </summary>
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region

#Region " Event Handlers "


    ''' <summary>
    ''' The editor opens pre-filled with the current client and the selected engineer and machine
    ''' filters, so a new timesheet starts from the active filter choices.
    ''' </summary>
    Public Sub ADDTIMESHEETBUTTON_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields

            Dim screenResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, .EngineerUID = _cfg.Fields.EngineerUIDFilterComboBox.SelectedValue, .MachineID = _cfg.Fields.MachineIDFilterComboBox.SelectedValue})

            ' A cancelled dialog still triggers a refresh when it reports row-version validation,
            ' since the underlying data may have changed; any non-cancel result refreshes too.
            If screenResult.Result <> DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
                _cfg.Refresh()
            End If
            ' After a cancel, focus returns to the first filter; when a cancel came with
            ' row-version validation, both this block and the refresh above run.
            If screenResult.Result = DialogResult.Cancel Then
                _cfg.SelectFirstFilter()
            End If

        End With
    End Sub


    ''' <summary>
    ''' F11 is excluded here, Alt+C is a deliberate no-op, F4 points at the expand or collapse
    ''' button, and Alt+F or Alt+L run the filter or clear action only when that button's permission
    ''' is Enabled.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                'Check for F11 - it will be handled on MainForm_KeyDown
                If Not e.KeyCode = Keys.F11 Then

                    'Check for ALT+C
                    If e.Alt And e.KeyCode = Keys.C Then

                        'No need for initialise, because filters does not change

                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A zero-width column for the expanded filter panel means the panel is
                        ' collapsed, so the expand button is highlighted; otherwise the collapse
                        ' button is.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                    ElseIf e.Alt And e.KeyCode = Keys.F Then

                        With .Fields
                            ' Only the Enabled permission passes; ReadOnly or Disabled leaves the
                            ' shortcut with no effect.
                            If .FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                .FilterPanelFilterButton.Select()
                                ' Nothing is passed for sender and arguments because
                                ' FilterButton_Click uses neither; the call goes through the
                                ' configuration's BusinessLogic instance.
                                _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                            End If
                        End With

                    ElseIf e.Alt And e.KeyCode = Keys.L Then

                        With .Fields
                            If .FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                                .FilterPanelClearButton.Select()
                                _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                            End If
                        End With

                    End If
                End If
            End With

        Catch se As ScreenDataException
            ' Screen data errors keep their own error type, parameter text and user message; the
            ' empty argument skips an optional parameter.
            _cfg.SetAbortAndClose(se.ErrorType, se.Message, , se.ParameterText, se.UserErrorMessage)
        Catch ex As Exception
            ' Any other exception is recorded as ScreenUnhandledException with the exception
            ' attached.
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            ' Checked in Finally so that an abort set by either catch, or set earlier, escalates
            ' to MainForm.ScreenCriticalError.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#Region "Refresh"
    ''' <summary>
    ''' Initialises the grid lazily, then reloads it unless the screen is initialised, the grid is
    ''' clean and the cached data is still valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As System.Object, e As System.EventArgs)
        With _cfg.Fields
            If Not .Grid.IsInitialised Then
                .Grid.Initialise()
            End If

            ' All three conditions must hold to skip; for example, a call before IsInitialised is
            ' True always reloads, even when the grid is clean and the cache is valid.
            If _cfg.IsInitialised AndAlso Not .Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub

            _cfg.DataBinder.Refresh_Grid()

            ' After a reload, the grid's dependency permission is set to Enabled.
            .Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled

        End With
    End Sub
#End Region

#Region " Grid Events "

    ''' <summary>
    ''' Grid buttons are dispatched by name; only GRID_EDITTIMESHEETBUTTON is handled, and any other
    ''' name does nothing.
    ''' </summary>
    Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As Controls.Grids.GridRow)
        With _cfg.Fields

            Select Case buttonName
                Case "GRID_EDITTIMESHEETBUTTON"
                    ' A row with no TimesheetID is ignored, so the editor is never opened without
                    ' an id.
                    If row(Screens.Timesheet.List.Fields.Grid_Columns.TimesheetID) Is Nothing Then Exit Sub

                    With App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters() With {.TimesheetID = row(Screens.Timesheet.List.Fields.Grid_Columns.TimesheetID)})

                        ' Follows the add button's refresh rule, but does not move focus after a
                        ' cancel.
                        If .Result <> DialogResult.Cancel OrElse .HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                    End With
            End Select

        End With
    End Sub

    Friend Sub Grid_RowDoubleClick(sender As Object, row As Controls.Grids.GridRow)
        With _cfg.Fields

            ' A double-click opens the editor only when the edit button itself would be usable:
            ' full access, or ReadOnly access where the button is not a data action and is not
            ' currently modal.
            If ((.Grid_Columns.EditTimesheetButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled) OrElse ((.Grid_Columns.EditTimesheetButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly) AndAlso (Not .Grid_Columns.EditTimesheetButton.IsDataAction) AndAlso (Not .Grid_Columns.EditTimesheetButton.ControlPermissions.IsModal))) Then
                ' Reuses the button path, so a double-click gets the same missing-id check and
                ' refresh rule as the button.
                Grid_ButtonClick(sender, "GRID_EDITTIMESHEETBUTTON", row)
            End If

        End With
    End Sub

#End Region

#Region " Filter Panel Events "

    ''' <summary>
    ''' Validates the date range before querying; when validation fails, the messages are joined
    ''' with newlines into one box and the grid is left untouched.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As System.EventArgs)

        With _cfg.Fields

            Dim result = New List(Of String)

            ' Values are nullable, so if either date is Nothing the comparison yields Nothing,
            ' which If treats as False, and an open-ended range passes. For example, From 10/05
            ' with To 03/05 adds the message.
            If .FromDateFilterDatePicker.Value > .ToDateFilterDatePicker.Value Then
                result.Add("'From Date' cannot be after 'To Date'")
            End If

            'Return results if available
            If result.Count > 0 Then

                MessageBoxHelper.ShowOK(Join(result.ToArray, vbNewLine), False)

            Else

                ' Clearing the cache makes Refresh fetch fresh data, and the flag is set before
                ' the refresh runs.
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True

                _cfg.Refresh()

            End If
        End With

    End Sub

    ''' <summary>
    ''' Resets every filter to its default and replaces the spawn parameters, so values the screen
    ''' was opened with no longer apply.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields

            Grid_DATA.CacheItem = Nothing

            _cfg.SpawnParameters = New Screens.Timesheet.List.SpawnParameters

            ' ClientID holds the id while the selector shows the name, so both are cleared.
            .ClientID = Nothing
            .ClientIDFilterSelector.Value = Nothing
            .MachineIDFilterComboBox.SelectedValue = Nothing
            .JobNumberFilterTextBox.Value = Nothing
            .EngineerUIDFilterComboBox.SelectedValue = Nothing
            ' The default From date is seven days before APSV.SysDate, so a SysDate of 15/05 gives
            ' 08/05; if SysDate is Nothing, the null-conditional call leaves the date empty.
            .FromDateFilterDatePicker.Value = APSV.SysDate?.AddDays(-7)
            .ToDateFilterDatePicker.Value = Nothing

            ' Cleared before Refresh so the refresh runs as an unfiltered load.
            _cfg.IsFilterButtonClicked = False

            _cfg.Refresh()

        End With
    End Sub


    ''' <summary>
    ''' After collapsing, focus moves to the first control in the content panel; the panel found
    ''' must be a TableLayoutPanel with at least one control, or the cast or the index throws.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)
        App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

        _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
    End Sub

    ''' <summary>
    ''' After expanding, focus goes to the first filter control.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)
        App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)

        _cfg.SelectFirstFilter()
    End Sub

#Region " Filter Change "

    ''' <summary>
    ''' Opens the client selector with no preset; on any non-cancel result, the chosen id goes to
    ''' ClientID and the client name goes into the selector text.
    ''' </summary>
    Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            Dim screenResult = App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters() With {.ClientID = Nothing})
            If Not screenResult.Result = DialogResult.Cancel Then
                .ClientID = CType(screenResult.Fields, Screens.Client.Selector.Fields).ClientID
                .ClientIDFilterSelector.Value = CType(screenResult.Fields, Screens.Client.Selector.Fields).ClientName
            End If

        End With
    End Sub

    ''' <summary>
    ''' On a client change, the machine selection is cleared, and the machine list is reloaded for
    ''' the new client, or emptied when there is no client. The filter button is re-checked and the
    ''' grid cache is dropped.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As System.EventArgs)

        Try
            With _cfg.Fields
                'Ensure we can filter
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                'Reset Combobox 
                .MachineIDFilterComboBox.SelectedValue = Nothing
                If .ClientID IsNot Nothing Then
                    ' Loads the machines for this client; a failed result becomes a
                    ' ScreenDataException, which the catch below turns into an abort.
                    FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, False, Nothing, Nothing)
                    If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False, False)

                    ' Events are suppressed while the combo is filled, so Initialize does not fire
                    ' the machine change handler for the rows it loads.
                    Settings.WFSV.IsSuppressEvents = True
                    .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)
                    Settings.WFSV.IsSuppressEvents = False

                    ' The machine combo is enabled only on this branch, where a client's list has
                    ' been loaded.
                    .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                Else
                    'Reset data so when it loads it will bring the correct data
                    .MachineIDFilterComboBox.Clear()

                    ' With no client, the machine combo falls back to ReadOnly access.
                    .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                End If

                'Reset Grid
                Grid_DATA.CacheItem = Nothing
                ' Before initialisation, default values can be set without hiding content;
                ' afterwards, any change hides the grid until the filter is run again.
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False

                    'Hide off-screen content until we refresh the grid
                    _cfg.SetContentPanelVisibility(False)
                End If

            End With

        Catch se As ScreenDataException
            _cfg.SetAbortAndClose(se.ErrorType, se.Message, , se.ParameterText, se.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the other change handlers: re-check filter validity, drop cached
    ''' grid data and, once initialised, hide the content panel.
    ''' </summary>
    Public Sub MachineIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                'Ensure we can filter
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                'Reset Grid
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False

                    'Hide off-screen content until we refresh the grid
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With

        Catch se As ScreenDataException
            _cfg.SetAbortAndClose(se.ErrorType, se.Message, , se.ParameterText, se.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each job number edit re-checks filter validity and invalidates the grid; range limits are
    ''' enforced only when the box is left.
    ''' </summary>
    Public Sub JobNumberFilterTextBox_TextChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                'Ensure we can filter
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                'Reset Grid
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False

                    'Hide off-screen content until we refresh the grid
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With

        Catch se As ScreenDataException
            _cfg.SetAbortAndClose(se.ErrorType, se.Message, , se.ParameterText, se.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The engineer selection follows the same reset rule as the other filters.
    ''' </summary>
    Public Sub EngineerUIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                'Ensure we can filter
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                'Reset Grid
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False

                    'Hide off-screen content until we refresh the grid
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With

        Catch se As ScreenDataException
            _cfg.SetAbortAndClose(se.ErrorType, se.Message, , se.ParameterText, se.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' From date changes only reset state here; the ordering against To date is checked when Filter
    ''' is clicked.
    ''' </summary>
    Public Sub FromDateFilterDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                'Ensure we can filter
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                'Reset Grid
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False

                    'Hide off-screen content until we refresh the grid
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With

        Catch se As ScreenDataException
            _cfg.SetAbortAndClose(se.ErrorType, se.Message, , se.ParameterText, se.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' To date changes follow the same reset rule; a Nothing To date leaves the range open-ended.
    ''' </summary>
    Public Sub ToDateFilterDatePicker_ValueChanged(sender As Object, e As System.EventArgs)
        Try
            With _cfg.Fields
                'Ensure we can filter
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

                'Reset Grid
                Grid_DATA.CacheItem = Nothing
                If _cfg.IsInitialised Then
                    _cfg.IsFilterButtonClicked = False

                    'Hide off-screen content until we refresh the grid
                    _cfg.SetContentPanelVisibility(False)
                End If
            End With

        Catch se As ScreenDataException
            _cfg.SetAbortAndClose(se.ErrorType, se.Message, , se.ParameterText, se.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region " Filter Leave "

    ''' <summary>
    ''' Out-of-range job numbers are not clamped to the bound: a message shows the bound and the
    ''' value is cleared. The # format prints the bound as a plain integer without separators.
    ''' </summary>
    Public Sub JobNumberFilterTextBox_Leave(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            If .JobNumberFilterTextBox.Value IsNot Nothing AndAlso .JobNumberFilterTextBox.Value < .JobNumberFilterTextBox.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'Service Call No' cannot be less than {0:#################}", .JobNumberFilterTextBox.MinValue), False)
                .JobNumberFilterTextBox.Value = Nothing
            End If

            ' This check sees the value left by the first check, so a value already cleared to
            ' Nothing is skipped.
            If .JobNumberFilterTextBox.Value IsNot Nothing AndAlso .JobNumberFilterTextBox.Value > .JobNumberFilterTextBox.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'Service Call No' cannot be greater than {0:#################}", .JobNumberFilterTextBox.MaxValue), False)
                .JobNumberFilterTextBox.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' A From date outside MinValue or MaxValue is reported in dd/MM/yyyy form and cleared instead
    ''' of being adjusted.
    ''' </summary>
    Public Sub FromDateFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            If .FromDateFilterDatePicker.Value IsNot Nothing AndAlso .FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be before {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MinValue), False)
                .FromDateFilterDatePicker.Value = Nothing
            End If

            If .FromDateFilterDatePicker.Value IsNot Nothing AndAlso .FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'From Date' cannot be after {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MaxValue), False)
                .FromDateFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' The To date gets the same bound checks; clearing it leaves the range open-ended.
    ''' </summary>
    Public Sub ToDateFilterDatePicker_Leave(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            If .ToDateFilterDatePicker.Value IsNot Nothing AndAlso .ToDateFilterDatePicker.Value < .ToDateFilterDatePicker.MinValue Then
                MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be before {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MinValue), False)
                .ToDateFilterDatePicker.Value = Nothing
            End If

            If .ToDateFilterDatePicker.Value IsNot Nothing AndAlso .ToDateFilterDatePicker.Value > .ToDateFilterDatePicker.MaxValue Then
                MessageBoxHelper.ShowOK(String.Format("'To Date' cannot be after {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MaxValue), False)
                .ToDateFilterDatePicker.Value = Nothing
            End If
        End With
    End Sub

#End Region

#End Region

#End Region

End Class
End Namespace
