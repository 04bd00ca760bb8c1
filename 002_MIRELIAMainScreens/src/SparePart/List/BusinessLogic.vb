' Handles the events of a list screen whose grid shows sales order lines filtered by client,
' machine range, machine, an order date range and free search text. Every filter-control handler
' follows the same path: it re-checks DataBinder.Filters_IsValid to enable or disable the filter
' button, drops the cached grid result in Grid_DATA.CacheItem and, once the screen is initialised,
' clears IsFilterButtonClicked and hides the content panel. The filter and clear buttons then ask
' _cfg to refresh, and RefreshGrids_GridTab reloads the grid only when the cache is invalid or the
' grid is dirty. Handlers wrapped in Try report failures through SetAbortAndClose, and their
' Finally block raises ScreenCriticalError whenever the abort flag is set.
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Base
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Constants
Imports MIRELIA.Common.Structures
Imports CloudStreet.WinForms.Authentication
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports Security = CloudStreet.WinForms.Security
Imports Settings = CloudStreet.WinForms.Settings

Namespace SparePart.List
    ''' <summary>
    ''' Holds no state of its own beyond the screen configuration; all controls, flags and the data
    ''' binder are reached through _cfg, so each handler assumes the Configuration has already built
    ''' its Fields.
    ''' </summary>
    Public Class BusinessLogic

#Region " Class Variables, Events and Constructors "

        ''' <summary>
        ''' Set once in the constructor and shared by every handler, including the keyboard
        ''' shortcuts that call back into this same instance through _cfg.BusinessLogic.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region " Class Implementation "

#Region " Button Code "

        ' <<ADDSALESORDERBUTTON_CLICK|MAR/9/2023-14:05:22|0>>
        Public Sub ADDSALESORDERBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                Dim result As ScreenResult

                ' Opens the sales order editor as a dialog, pre-filled with the client currently
                ' chosen in the filter and with OrderTypeID fixed at 3.
                result = App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Editor.Configuration), _
                               New Screens.SalesOrder.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, _
                                                                                     .OrderTypeID = 3})
                With CType(result.Fields, Screens.SalesOrder.Editor.Fields)
                    ' A cancelled dialog does nothing; otherwise the details screen opens only
                    ' when the editor reports a SalesOrderID, so a confirmed dialog with no ID is
                    ' ignored.
                    If result.Result <> Windows.Forms.DialogResult.Cancel Then
                        'after editing 
                        If .SalesOrderID.HasValue Then

                            MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), _
                                           New Screens.SalesOrder.Details.SpawnParameters() With {.SalesOrderID = CType(result.Fields, Screens.SalesOrder.Editor.Fields).SalesOrderID}, False)

                        End If

                    End If
                End With
            End With
        End Sub

#End Region

#Region " Form Code "

        ''' <summary>
        ''' Keyboard shortcuts for the screen: F4 toggles the filter panel, Alt+F runs the filter
        ''' and Alt+L clears it. F11 and Alt+C are caught first and return without doing anything
        ''' here.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    End If

                    ' e.Alt And e.KeyCode = Keys.C compares the Boolean Alt flag with the key
                    ' test, so the check is true only when Alt is held and the key is C.
                    If e.Alt And e.KeyCode = Keys.C Then
                        Exit Sub
                    End If

                    If e.KeyCode = Keys.F4 Then
                        ' A filter-panel column width of 0 means the panel is collapsed, so F4
                        ' highlights the expand button; any other width highlights the collapse
                        ' button.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            'either expand pannel
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            'or collapse panel
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If

                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.F Then
                        With .Fields.FilterPanelFilterButton
                            ' The shortcut respects the button's current permission: when the
                            ' button is disabled or read-only, Alt+F does nothing rather than
                            ' bypassing the rule.
                            If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                                .Select()
                                ' The click handler is called directly with Nothing for sender and
                                ' e, which is allowed because FilterButton_Click never reads
                                ' either argument.
                                _cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
                            End If
                        End With
                        Exit Sub
                    End If

                    If e.Alt And e.KeyCode = Keys.L Then
                        With .Fields.FilterPanelClearButton
                            If .ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
                                .Select()
                                _cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                            End If
                        End With
                        Exit Sub
                    End If

                End With
            Catch ex As ScreenDataException
                ' Screen data errors keep their own error type and user message; any other
                ' exception is logged as an unhandled screen exception.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                ' Runs on every path, so an abort flag set by either catch block, or left set
                ' earlier, ends in the critical-error handling.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " Tab Code "

#Region " Grid - GridTab "

        ''' <summary>
        ''' The grid is initialised on first use, then its data is reloaded unless all three hold:
        ''' the screen is initialised, the grid has no unsaved changes and the cached data is still
        ''' valid.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As System.EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' The filter handlers set Grid_DATA.CacheItem to Nothing, which makes IsValid fail
            ' here and forces the reload on the next refresh.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then
                Exit Sub
            End If

            _cfg.DataBinder.Refresh_Grid()
            ' After a reload the grid is enabled through its dependency permission, so it stays
            ' locked until data has been bound at least once.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled


        End Sub

        ''' <summary>
        ''' Grid buttons are told apart by name; only GRID_EDITSALESORDERLINEBUTTON is handled, and
        ''' any other name falls through the Select Case without effect.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITSALESORDERLINEBUTTON"

                        ' A row without a SalesOrderLineID, such as an empty or new row, has
                        ' nothing to edit, so no dialog opens.
                        If row.Value(Fields.Grid_Columns.SalesOrderLineID) Is Nothing Then
                            Exit Sub
                        End If

                        Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrderLine.Editor.Configuration), _
                                                            New Screens.SalesOrderLine.Editor.SpawnParameters() With {.SalesOrderLineID = row.Value(Fields.Grid_Columns.SalesOrderLineID)})
                        ' The grid is refreshed after any confirmed edit, and also after a cancel
                        ' when the result carries row-version validation, so the data shown stays
                        ' current with the stored record.
                        If screenResult.Result <> Windows.Forms.DialogResult.Cancel OrElse screenResult.HasRowVersionValidation Then
                            _cfg.Refresh()
                        End If

                End Select
            End With
        End Sub

        ''' <summary>
        ''' A double-click edits the row only when the edit button is enabled, or when it is
        ''' read-only but neither a data action nor modal; in every other case the double-click is
        ''' ignored.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            With _cfg.Fields
                If Fields.Grid_Columns.EditSalesOrderLineButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled OrElse _
                    ((Fields.Grid_Columns.EditSalesOrderLineButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadOnly) AndAlso _
                    Not (Fields.Grid_Columns.EditSalesOrderLineButton.IsDataAction OrElse Fields.Grid_Columns.EditSalesOrderLineButton.ControlPermissions.IsModal)) _
                   Then
                    Grid_ButtonClick(sender, "GRID_EDITSALESORDERLINEBUTTON", row)
                End If
            End With
        End Sub

#End Region

#End Region

#Region " Filter Panel Code "

#Region " FilterPanelFilterButton "

        ''' <summary>
        ''' Validates the filters, then forces a fresh search by dropping the cached grid data,
        ''' marking the filter as applied and refreshing the screen.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Dim errors As New List(Of String)

                ' Both pickers hold nullable dates; when either is empty the comparison yields
                ' Nothing, which If treats as False, so a one-sided range passes. For example,
                ' From 10/03 and To 05/03 is rejected.
                If .FromDateFilterDatePicker.Value > .ToDateFilterDatePicker.Value Then
                    errors.Add("'Order From Date' cannot be after 'Order To Date'")
                End If

                ' All messages are collected first and shown together, one per line, and the
                ' refresh is skipped so the old results are not replaced by a bad search.
                If errors.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Join(vbNewLine, errors), False)
                    Exit Sub
                End If

                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

#End Region

#Region " FilterPanelClearButton "

        ''' <summary>
        ''' Resets the filter to its defaults: the spawn parameters are replaced so any values the
        ''' screen was opened with no longer apply, every filter control is emptied and the grid
        ''' reloads unfiltered.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' A fresh SpawnParameters object drops any client or other preset passed in when
                ' the screen was opened.
                _cfg.SpawnParameters = New SpawnParameters()

                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                .MachineRangeIDFilterComboBox.SelectedValue = Nothing
                .MachineIDFilterComboBox.SelectedValue = Nothing
                .FromDateFilterDatePicker.Value = Nothing
                .ToDateFilterDatePicker.Value = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing

                ' IsFilterButtonClicked goes back to False, marking the results as not coming from
                ' an applied filter.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

#End Region

#Region " FilterPanelCollapseButton "

        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' After collapsing, focus moves on from the first control inside the content panel, so
            ' the keyboard cursor does not stay in the hidden filter panel.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), TableLayoutPanel).Controls(0), True)
        End Sub

#End Region

#Region "  FilterPanelExpandButton "

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' Expanding the panel puts focus straight into the first filter control.
            _cfg.SelectFirstFilter()
        End Sub

#End Region

#Region " ClientIDFilterSelector "

        Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' The client selector opens with no client preselected, whatever client the filter
                ' currently holds.
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), _
                                                                        New Client.Selector.SpawnParameters() With {.ClientID = Nothing})

                If result.Result <> Windows.Forms.DialogResult.Cancel Then
                    ' The ClientID is stored before the visible name is set, so if setting Value
                    ' raises the selector's text-changed handler, that handler already reads the
                    ' new ID.
                    .ClientID = CType(result.Fields, Client.Selector.Fields).ClientID
                    .ClientIDFilterSelector.Value = CType(result.Fields, Client.Selector.Fields).ClientName
                End If
            End With
        End Sub

        ''' <summary>
        ''' Reacts to a change of client: it rebuilds the machine list, which depends on both the
        ''' client and the machine range, and invalidates the current results.
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Any machine chosen earlier belonged to the old client or range, so the
                    ' selection is cleared before the list is rebuilt.
                    .MachineIDFilterComboBox.SelectedValue = Nothing

                    ' Both HasValue checks are plain Booleans, so And is harmless here; the
                    ' machine list loads only when a client and a machine range are both chosen.
                    If .ClientID.HasValue And .MachineRangeIDFilterComboBox.SelectedValue.HasValue Then
                        FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, False, Nothing, _
                                                                        .MachineRangeIDFilterComboBox.SelectedValue)

                        If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then
                            ' A failed load becomes a ScreenDataException, which the catch below
                            ' turns into an abort and close of the screen.
                            Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False, False)
                        End If

                        ' Events are suppressed while the combo is filled, so loading the list
                        ' does not run MachineIDFilterComboBox_SelectedValueChanged for each item.
                        Settings.WFSV.IsSuppressEvents = True
                        .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)
                        Settings.WFSV.IsSuppressEvents = False

                        .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                    Else
                        ' Without both client and range the machine combo is emptied and made
                        ' read-only, so no machine can be picked without its parents.
                        .MachineIDFilterComboBox.Clear()
                        .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing 'when user changed the search criteria from the past search, clear cacahed result

                    ' While the screen is still loading, the content panel is left as it is; after
                    ' that, any filter change hides the results until the filter button is pressed
                    ' again.
                    If _cfg.IsInitialised Then       'if  screen has been loaded before, not when it loads for the first time
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch scex As ScreenDataException
                _cfg.SetAbortAndClose(scex.ErrorType, scex.Message,, scex.ParameterText, scex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " MachineRangeIDFilterComboBox "

        ''' <summary>
        ''' Machine range changes go through the same steps as a client change, because the machine
        ''' list depends on both values.
        ''' </summary>
        Public Sub MachineRangeIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    .MachineIDFilterComboBox.SelectedValue = Nothing

                    ' Loads the machines for the current client within the newly chosen range,
                    ' with the same arguments as in the client handler.
                    If .ClientID.HasValue And .MachineRangeIDFilterComboBox.SelectedValue.HasValue Then
                        FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, False, Nothing, _
                                                                        .MachineRangeIDFilterComboBox.SelectedValue)

                        If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then
                            Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False, False)
                        End If

                        ' Events stay suppressed only while the combo is refilled, so its own
                        ' change handler does not fire in the middle of the rebuild.
                        Settings.WFSV.IsSuppressEvents = True
                        .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)
                        Settings.WFSV.IsSuppressEvents = False

                        .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
                    Else
                        .MachineIDFilterComboBox.Clear()
                        .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
                    End If
                    Grid_DATA.CacheItem = Nothing 'when user changed the search criteria from the past search, clear cacahed result

                    If _cfg.IsInitialised Then       'if  screen has been loaded before, not when it loads for the first time
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch scex As ScreenDataException
                _cfg.SetAbortAndClose(scex.ErrorType, scex.Message,, scex.ParameterText, scex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " MachineIDFilterComboBox "

        ''' <summary>
        ''' The machine is a leaf filter with no dependent lists, so a change only re-checks filter
        ''' validity and invalidates the shown results.
        ''' </summary>
        Public Sub MachineIDFilterComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    ' Setting the cache to Nothing means the next refresh must query again instead
                    ' of reusing results from the earlier machine selection.
                    Grid_DATA.CacheItem = Nothing 'when user changed the search criteria from the past search, clear cacahed result

                    If _cfg.IsInitialised Then       'if  screen has been loaded before, not when it loads for the first time
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch scex As ScreenDataException
                _cfg.SetAbortAndClose(scex.ErrorType, scex.Message,, scex.ParameterText, scex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " FromDateFilterDatePicker "

        ''' <summary>
        ''' A change to the From date re-checks filter validity and hides stale results; the From/To
        ''' order check is left to FilterButton_Click.
        ''' </summary>
        Public Sub FromDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing 'when user changed the search criteria from the past search, clear cacahed result

                    If _cfg.IsInitialised Then       'if  screen has been loaded before, not when it loads for the first time
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch scex As ScreenDataException
                _cfg.SetAbortAndClose(scex.ErrorType, scex.Message,, scex.ParameterText, scex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " ToDateFilterDatePicker "

        ''' <summary>
        ''' Same handling as the From date; an inverted range is allowed while typing and rejected
        ''' only when the filter is applied.
        ''' </summary>
        Public Sub ToDateFilterDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing 'when user changed the search criteria from the past search, clear cacahed result

                    If _cfg.IsInitialised Then       'if  screen has been loaded before, not when it loads for the first time
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch scex As ScreenDataException
                _cfg.SetAbortAndClose(scex.ErrorType, scex.Message,, scex.ParameterText, scex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " DBSearchTextFilterTextBox "

        ''' <summary>
        ''' Every edit of the search text invalidates the cached result, so typing alone never shows
        ''' results for a half-typed search.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                With _cfg.Fields

                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing 'delete cache when user  changed the search criteria from the past search
                    If _cfg.IsInitialised Then       'if  screen has been loaded before, not when it loads for the first time
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If

                End With
            Catch scex As ScreenDataException
                _cfg.SetAbortAndClose(scex.ErrorType, scex.Message,, scex.ParameterText, scex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

#End Region

#Region " Validating "

        ''' <summary>
        ''' Checks the From date against the picker's bounds when focus leaves it. An out-of-range
        ''' value shows a message and is cleared, not clamped to the bound.
        ''' </summary>
        Public Sub FromDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields

                If .FromDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue Then
                    ' In the dd/MM/yyyy format the slash is replaced by the current culture's date
                    ' separator, and the order is fixed as day, month, year.
                    MessageBoxHelper.ShowOK(String.Format("'Order From Date' cannot be before {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MinValue), False)
                    .FromDateFilterDatePicker.Value = Nothing
                End If

                ' If the first check already cleared the value, HasValue is False here, so at most
                ' one message appears.
                If .FromDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Order From Date' cannot be after {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MaxValue), False)
                    .FromDateFilterDatePicker.Value = Nothing
                End If

            End With
        End Sub

        ''' <summary>
        ''' Applies the same bound checks to the To date; a cleared value leaves the range open at
        ''' that end, which FilterButton_Click accepts.
        ''' </summary>
        Public Sub ToDateFilterDatePicker_Leave(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields

                If .ToDateFilterDatePicker.Value.HasValue AndAlso .ToDateFilterDatePicker.Value < .ToDateFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Order To Date' cannot be before {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MinValue), False)
                    .ToDateFilterDatePicker.Value = Nothing
                End If

                ' A value above MaxValue is replaced by Nothing, so a date past the allowed range
                ' never reaches the search.
                If .ToDateFilterDatePicker.Value.HasValue AndAlso .ToDateFilterDatePicker.Value > .ToDateFilterDatePicker.MaxValue Then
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
