' Runs a list screen of sales order lines: a filter panel (client, machine range, machine, date
' range, search text), a grid of lines, and toolbar and keyboard actions. Every handler works on
' the one Configuration held in _cfg, reading and writing its Fields, DataBinder and the flags
' IsInitialised, IsFilterButtonClicked and IsAbortAndClose. Each filter change rechecks the
' filters, sets the Filter button's permission, drops Grid_DATA.CacheItem and hides the content
' panel, so old rows are not shown against new filters. Only the Filter button, or a refresh from
' an editor dialog, reloads rows through _cfg.Refresh. The machine list can load only after both a
' client and a machine range are chosen.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers

Namespace AncillaryEquipment.List
    ''' <summary>
    ''' Event logic for the screen. It holds no state of its own beyond the Configuration reference;
    ''' the grid cache and the filter lookup cache are the shared Grid_DATA and FILTER_PANEL_DATA
    ''' objects.
    ''' </summary>
    Public Class BusinessLogic
        ''' <summary>
        ''' The screen's configuration, shared with the screen's other parts. Its Fields, DataBinder
        ''' and flags are read and written by every handler here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The config must be the same Configuration whose BusinessLogic property points back to
        ''' this instance, because KeyDown calls handlers through _cfg.BusinessLogic and not through
        ''' Me.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#Region " Toolbar buttons "

#Region " AddSalesOrderButton Control Code "

        ''' <summary>
        ''' Opens the sales order editor as a modal dialog for the client in Fields.ClientID with
        ''' OrderTypeID 2. It opens the order's details screen only when the dialog was not
        ''' cancelled and returned an order ID.
        ''' </summary>
        Public Sub ADDSALESORDERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Dim Results As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.SalesOrder.Editor.Configuration), New MIRELIA.Main.Screens.SalesOrder.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .OrderTypeID = 2})
                ' The cast runs before the cancel check. Because AndAlso short-circuits below,
                ' SalesOrderID is read only when the dialog result is not Cancel.
                Dim Fields As MIRELIA.Main.Screens.SalesOrder.Editor.Fields = CType(Results.Fields, MIRELIA.Main.Screens.SalesOrder.Editor.Fields)

                If (Results.Result <> DialogResult.Cancel) AndAlso (Not Fields.SalesOrderID Is Nothing) Then
                    MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.SalesOrder.Details.Configuration), New MIRELIA.Main.Screens.SalesOrder.Details.SpawnParameters With {.SalesOrderID = Fields.SalesOrderID}, False)
                End If
            End With
        End Sub

#End Region

#End Region

        ''' <summary>
        ''' Handles keyboard shortcuts: F4 highlights the filter panel expand or collapse button,
        ''' Alt+F filters and Alt+L clears. F11 and Alt+C end the handler at once, before any later
        ''' check can act on them. Any failure is turned into an abort-and-close request.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    ' Each branch returns after handling its key, so one key press triggers at
                    ' most one action.
                    If e.KeyCode = System.Windows.Forms.Keys.F11 Then
                        Return
                    End If

                    If e.Alt And (e.KeyCode = Keys.C) Then
                        Return
                    End If

                    If e.KeyCode = System.Windows.Forms.Keys.F4 Then
                        ' A zero-width expanded filter column means the panel is collapsed, so the
                        ' expand button is highlighted. Any other width highlights the collapse
                        ' button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Return
                    End If

                    ' In VB "=" binds tighter than "And", so this reads as Alt pressed and key F.
                    If e.Alt And e.KeyCode = Keys.F Then
                        ' Alt+F is honoured only when the Filter button is Enabled, matching
                        ' what a mouse click allows.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            ' Focus moves to the button first so the screen looks as if the button
                            ' had been clicked. The handler is then called directly with Nothing
                            ' for sender and e, which FilterButton_Click never reads.
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If

                    If e.Alt And e.KeyCode = Keys.L Then
                        ' As with Alt+F, Alt+L acts only when the Clear button is Enabled; in
                        ' every other state the key is ignored.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If
                End With

            Catch ex As Common.Structures.ScreenDataException
                ' A ScreenDataException carries its own error type, parameter text and user
                ' message, and these are passed on unchanged.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any other exception is passed in whole under the fixed error type 19, with no
                ' message text.
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' The flag is checked whether or not this call set it, so an abort left pending by
                ' an earlier step also reaches ScreenCriticalError here.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#Region " Grid Events "

        ''' <summary>
        ''' Runs when the grid tab needs its contents. It initialises the grid on first use, then
        ''' reloads rows only when needed, so switching tabs does not query again while the cached
        ''' data is still good.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                If Not .Grid.IsInitialised Then .Grid.Initialise()

                ' Rows reload in three cases: the screen has not finished initialising, the grid
                ' is marked dirty, or Grid_DATA no longer holds valid data. Filter changes take
                ' the last path, because they set Grid_DATA.CacheItem to Nothing.
                If Not _cfg.IsInitialised OrElse .Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
                    _cfg.DataBinder.Refresh_Grid()
                    ' The grid is enabled only after a reload. When the cached data is reused, the
                    ' grid keeps its current permission.
                    .Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                End If
            End With
        End Sub

#Region " Grid Button Click Logic "

        ''' <summary>
        ''' Dispatches a grid button click by the button's name. Only the edit sales order line
        ''' button is handled, so any other name does nothing.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITSALESORDERLINEBUTTON"
                        ' Rows with no SalesOrderLineID, such as empty or placeholder rows, cannot
                        ' be edited, so the click is ignored.
                        If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then
                            Return
                        End If

                        Dim Results As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.SalesOrderLine.Editor.Configuration), New MIRELIA.Main.Screens.SalesOrderLine.Editor.SpawnParameters With {.SalesOrderLineID = CType(row.Value(Fields.Grid_Columns.SalesOrderLineID), Integer?)})

                        ' The screen refreshes after any result other than Cancel. It also
                        ' refreshes after Cancel when the result reports HasRowVersionValidation,
                        ' so the grid is reloaded in that case too.
                        If (Results.Result <> DialogResult.Cancel) OrElse (Results.HasRowVersionValidation) Then
                            _cfg.Refresh()
                        End If
                End Select
            End With
        End Sub

#End Region

#Region " Grid Row Double Click "

        ''' <summary>
        ''' A double-click runs the edit action only where clicking the button would. That means the
        ''' button is Enabled, or it is ReadOnly and is neither a data action nor modal.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields

                ' Determine whether any of the buttons can be fired as a default action
                If Fields.Grid_Columns.EditSalesOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
                    (Fields.Grid_Columns.EditSalesOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditSalesOrderLineButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditSalesOrderLineButton.ControlPermissions.IsModal) Then
                    ' Uses the same button name as a real click, so a double-click and a button
                    ' click share one edit path.
                    Grid_ButtonClick(sender, "GRID_EDITSALESORDERLINEBUTTON", row)
                End If
            End With
        End Sub

#End Region

#Region " Grid 1,1 Anomoly "

#End Region

#End Region

#Region " Filter Panel Button Events "

#Region " FilterButton Control Code "

        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' Example show the validation errors and why it can't filter
            ' Nothing is an error as all filters are nullable
            ' so performed repetitive GT LT EQ and filter date ranges
            With _cfg.Fields

                ' Messages are collected in a list so that further checks could report together.
                ' At present only the date order rule adds to it.
                Dim errors As New List(Of String)
                Dim FromDateValue As Date? = .FromDateFilterDatePicker.Value
                Dim ToDateValue As Date? = .ToDateFilterDatePicker.Value
                ' The order is checked only when both dates are set; an empty date on either side
                ' means no bound. Example: From 10/03 and To 01/03 gives the error, while From
                ' 10/03 with no To passes.
                If FromDateValue.HasValue And ToDateValue.HasValue AndAlso FromDateValue > ToDateValue Then
                    errors.Add("'Order From Date' cannot be after 'Order To Date'")
                End If

                If errors.Count > 0 Then
                    ' Errors are shown one per line, and the grid is left as it was: nothing is
                    ' reloaded and the flag is not set.
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), False)
                Else
                    ' Dropping the cached grid data makes the refresh below query again instead of
                    ' reusing rows from the previous filter.
                    Grid_DATA.CacheItem = Nothing

                    ' Filter has been clicked so set this
                    _cfg.IsFilterButtonClicked = True

                    'Refresh screen gets new data from filters
                    'if grid data expires it updates grid

                    ' get all the valid data from screen
                    ' will invoke a database load
                    ' then invoke the grid refresh it will not refresh itself automatically
                    _cfg.Refresh()
                End If
            End With
        End Sub

#End Region

#Region " ClearFilterButton Control Code "

        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            'Filter has cleared so set this false as it does not want to fill the grid
            'indeed one would not want a click on grid and then data being refresh

            'Invalidate the grid so it has to re-query data
            'clear the object and force re-query
            With _cfg.Fields
                ' Dropping the cache first means the refresh below has to query again with the
                ' cleared filters.
                Grid_DATA.CacheItem = Nothing

                'set filters to null
                _cfg.SpawnParameters = New SpawnParameters
                ' The client filter keeps its ID in Fields.ClientID and shows only the name in the
                ' selector, so both must be cleared.
                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                .MachineRangeIDFilterComboBox.SelectedValue = Nothing
                .MachineIDFilterComboBox.SelectedValue = Nothing
                .FromDateFilterDatePicker.Value = Nothing
                .ToDateFilterDatePicker.Value = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing
                ' The flag is cleared after every control has been reset, so any handler that ran
                ' while the controls were cleared cannot leave it set.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

#End Region

#End Region

#Region " Grid expand/collapse logic "

#Region " Collapse logic "

        ''' <summary>
        ''' Collapses the filter panel, then moves focus to the first control of the content panel.
        ''' This expects the content panel to be a TableLayoutPanel with at least one child control,
        ''' or the casts and Item(0) fail.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

            ' Select a predetermined control
            _cfg.SelectNextControl(CType(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls.Item(0), Control), True)
        End Sub

#End Region

#Region " Expand logic "

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            ' The reverse of the collapse handler; focus goes to the first filter so the user can
            ' type at once.
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

#End Region

#End Region

#Region " Filters - Selector/ComboBoxes/DatePickers/DBSearch TextBoxes "

#Region " ClientIDFilterSelector Control Code "

        Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Opens the client selector with no client preselected. The selector's Fields
                ' carry both the chosen ClientID and ClientName.
                Dim Result As CloudStreet.WinForms.Layout.Screens.ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.Client.Selector.Configuration), New MIRELIA.Main.Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})

                If Not Result.Result = DialogResult.Cancel Then
                    ' The ID is stored before the name is shown, so
                    ' ClientIDFilterSelector_TextChanged, if the name change raises it, already
                    ' reads the new client.
                    .ClientID = CType(Result.Fields, MIRELIA.Main.Screens.Client.Selector.Fields).ClientID
                    .ClientIDFilterSelector.Value = CType(Result.Fields, MIRELIA.Main.Screens.Client.Selector.Fields).ClientName
                End If
            End With
        End Sub

        ''' <summary>
        ''' Runs when the client filter changes. It rechecks the filters, resets the machine choice
        ''' and, when a machine range is also set, reloads the machine list for that client and
        ''' range.
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    ' The Filter button's modal permission follows the DataBinder's filter
                    ' validation, so Filter and Alt+F are blocked while the filters are invalid.
                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' The machine list depends on client and range, so a machine chosen under the
                    ' old client is dropped before the list is rebuilt.
                    .MachineIDFilterComboBox.SelectedValue = Nothing

                    If _cfg.Fields.ClientID.HasValue And _cfg.Fields.MachineRangeIDFilterComboBox.SelectedValue.HasValue Then
                        ' The machine lookup is stored in FILTER_PANEL_DATA so the combo is built
                        ' from, and stays tied to, this cached result.
                        FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(_cfg.Fields.ClientID, False, Nothing, _cfg.Fields.MachineRangeIDFilterComboBox.SelectedValue)

                        If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then
                            ' A failed lookup is thrown as a ScreenDataException so the catch
                            ' below turns it into an abort-and-close with the lookup's own error
                            ' details.
                            Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False, False)
                        End If

                        ' Change events are suppressed while the combo is filled, so populating it
                        ' does not fire the machine selection handler.
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, MIRELIA.Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEID, MIRELIA.Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEFULLNAME)
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

                        .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        ' Without both client and range there is no machine list, so the combo is
                        ' emptied and made ReadOnly until both are chosen.
                        .MachineIDFilterComboBox.Clear()
                        .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    'invalidate and clear the filter panel lookup data so it reloads on next drop down reference
                    Grid_DATA.CacheItem = Nothing

                    'show color coded filter pane dependency on filter data
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " MachineRangeIDFilterComboBox Control Code "

        ''' <summary>
        ''' Runs when the machine range filter changes. It follows the same steps as
        ''' ClientIDFilterSelector_TextChanged: recheck the filters, reset the machine choice,
        ''' rebuild the machine list when client and range are both set, drop the grid cache and
        ''' hide the content.
        ''' </summary>
        Public Sub MachineRangeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    .MachineIDFilterComboBox.SelectedValue = Nothing

                    ' Both a client and a range are required; either one missing leaves the
                    ' machine combo cleared and ReadOnly.
                    If _cfg.Fields.ClientID.HasValue And _cfg.Fields.MachineRangeIDFilterComboBox.SelectedValue.HasValue Then
                        FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(_cfg.Fields.ClientID, False, Nothing, _cfg.Fields.MachineRangeIDFilterComboBox.SelectedValue)

                        If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False, False)
                        End If

                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
                        .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, MIRELIA.Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEID, MIRELIA.Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEFULLNAME)
                        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

                        .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    Else
                        .MachineIDFilterComboBox.Clear()
                        .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                    End If

                    'invalidate and clear the filter panel lookup data so it reloads on next drop down reference
                    Grid_DATA.CacheItem = Nothing

                    'show color coded filter pane dependency on filter data
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " MachineIDFilterComboBox Control Code "

        ''' <summary>
        ''' Runs when the machine filter changes. No other filter depends on the machine, so it only
        ''' rechecks the filters, drops the grid cache and hides the content panel.
        ''' </summary>
        Public Sub MachineIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'invalidate and clear the filter panel lookup data so it reloads on next drop down reference
                    Grid_DATA.CacheItem = Nothing

                    'show color coded filter pane dependency on filter data
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " FromDateFilterDatePicker Control Code "

        ''' <summary>
        ''' Runs when the from-date changes. The date order itself is checked only when Filter is
        ''' clicked; here the DataBinder's validation decides whether Filter is allowed.
        ''' </summary>
        Public Sub FromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'invalidate and clear the filter panel lookup data so it reloads on next drop down reference
                    Grid_DATA.CacheItem = Nothing

                    'show color coded filter pane dependency on filter data
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " ToDateFilterDatePicker Control Code "

        ''' <summary>
        ''' Runs when the to-date changes, with the same steps as the from-date handler.
        ''' </summary>
        Public Sub ToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'invalidate and clear the filter panel lookup data so it reloads on next drop down reference
                    Grid_DATA.CacheItem = Nothing

                    'show color coded filter pane dependency on filter data
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " DBSearchTextFilterTextBox Control Code "

        ''' <summary>
        ''' Runs when the search text changes. The filters are rechecked on every edit, so the
        ''' Filter button's permission follows each keystroke.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid() Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    'invalidate and clear the filter panel lookup data so it reloads on next drop down reference
                    Grid_DATA.CacheItem = Nothing

                    'show color coded filter pane dependency on filter data
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#Region " FromDateFilterDatePicker vs ToDateFilterDatePicker Date Range Validation logic "

#Region " FromDateFilterDatePicker Leave Event "

        ''' <summary>
        ''' Runs when focus leaves the from-date picker. It rejects a value outside the picker's
        ''' MinValue and MaxValue by telling the user and clearing the date.
        ''' </summary>
        Public Sub FromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)

            With _cfg.Fields

                ' If the FromDate < MinDate or > MaxDate display message and NULL the response
                If .FromDateFilterDatePicker.Value IsNot Nothing AndAlso (.FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue) Then
                    MessageBoxHelper.ShowOK(String.Format("'Order From Date' cannot be before {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MinValue), False)
                    .FromDateFilterDatePicker.Value = Nothing
                End If

                ' If the FromDate < MinDate or > MaxDate display message and NULL the response
                If .FromDateFilterDatePicker.Value IsNot Nothing AndAlso (.FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue) Then
                    MessageBoxHelper.ShowOK(String.Format("'Order From Date' cannot be after {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MaxValue), False)
                    .FromDateFilterDatePicker.Value = Nothing
                End If
            End With

        End Sub

#End Region

#Region " ToDateFilterDatePicker Leave Event "

        ''' <summary>
        ''' Runs when focus leaves the to-date picker. It applies the same MinValue and MaxValue
        ''' bounds check as the from-date picker, with messages naming 'Order To Date'.
        ''' </summary>
        Public Sub ToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' If the ToDate < MinDate or > MaxDate display message and NULL the response
                If .ToDateFilterDatePicker.Value IsNot Nothing AndAlso (.ToDateFilterDatePicker.Value < .ToDateFilterDatePicker.MinValue) Then
                    MessageBoxHelper.ShowOK(String.Format("'Order To Date' cannot be before {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MinValue), False)
                    .ToDateFilterDatePicker.Value = Nothing
                End If

                ' If the ToDate < MinDate or > MaxDate display message and NULL the response
                If .ToDateFilterDatePicker.Value IsNot Nothing AndAlso (.ToDateFilterDatePicker.Value > .ToDateFilterDatePicker.MaxValue) Then
                    MessageBoxHelper.ShowOK(String.Format("'Order To Date' cannot be after {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MaxValue), False)
                    .ToDateFilterDatePicker.Value = Nothing
                End If
            End With

        End Sub

#End Region

#End Region

#End Region

    End Class
End Namespace
