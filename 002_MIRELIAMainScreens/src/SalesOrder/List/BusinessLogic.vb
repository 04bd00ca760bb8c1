' Handles every user action on the sales-order list screen: toolbar and keyboard shortcuts, grid
' row buttons, lookup dialogs and filter-panel controls. All state is read and written through the
' shared Configuration held in _cfg, its Fields and DataBinder, plus the module-level Grid_DATA
' and FILTER_PANEL_DATA caches. Each filter-control change re-checks Filters_IsValid to enable or
' disable the Filter button and empties Grid_DATA.CacheItem. Once the screen is initialised, a
' change also hides the content panel and clears IsFilterButtonClicked, so old results stay hidden
' until the user filters again. FilterButton_Click and ClearFilterButton_Click set that flag and
' call _cfg.Refresh. RefreshGrids_GridTab reloads the grid only when the cache is invalid, the
' grid is dirty or the screen is not yet initialised.
Imports MIRELIA.Main.Screens.SalesOrder.Details
Imports MIRELIA.Main.Screens.SalesOrder.Editor
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Main.Screens.Checksheet.List
Imports MIRELIA.Main.Screens.Client.Selector
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Silos

Namespace SalesOrder.List

    ''' <summary>
    ''' Event handlers for the list screen. It keeps no state of its own beyond the Configuration
    ''' passed in, so every handler acts on the same screen instance that created it.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Owning screen configuration. Fields, DataBinder, flags such as IsInitialised and
        ''' IsFilterButtonClicked, and the abort/close machinery are all reached through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Opens the sales-order editor as a modal dialog, seeded with the current ClientID and the
        ''' order type chosen in the filter combo. If the editor returns a saved order, the details
        ''' screen for that order is then opened.
        ''' </summary>
        Public Sub ADDSALESORDERBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Open the DETAILS Screen as a Dialog for the new SalesOrderID..
                Dim res As ScreenResult = App.MainForm.OpenDialog(GetType(Main.Screens.SalesOrder.Editor.Configuration), _
                                                                                 New Screens.SalesOrder.Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .OrderTypeID = _cfg.Fields.OrderTypeIDFilterComboBox.SelectedValue})
                ' The dialog's Fields object is cast to the editor's Fields type so that the
                ' SalesOrderID it produced can be read.
                With CType(res.Fields, Main.Screens.SalesOrder.Editor.Fields)
                    ' Both checks are needed: a non-Cancel result without a SalesOrderID means
                    ' nothing was stored, and opening details would then have no ID to load.
                    If res.Result <> Windows.Forms.DialogResult.Cancel AndAlso .SalesOrderID.HasValue Then
                        ' If the new details were saved to DB, open the details screen with the new SalesOrder ID
                        MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {.SalesOrderID = CType(res.Fields, Main.Screens.SalesOrder.Editor.Fields).SalesOrderID})
                    End If
                End With
            End With
        End Sub

        ''' <summary>
        ''' Screen-level shortcut handler. F11 and Alt+C are left alone, F4 toggles the filter
        ''' panel, Alt+F runs the filter and Alt+L clears it. Any exception ends in
        ''' SetAbortAndClose, and the Finally block shows the critical-error screen whenever the
        ''' abort flag is set.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg
                    ' These early returns leave the keys untouched so that whatever else listens
                    ' for them still receives them.
                    If e.KeyCode = Windows.Forms.Keys.F11 Then
                        ' Pass through F11
                        Return
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        'Pass through ALT+C
                        Return
                    ElseIf e.KeyCode = Windows.Forms.Keys.F4 Then
                        ' Collapse / Expand the FilterPanel
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            ' A zero-width expanded-filter column means the panel is currently
                            ' collapsed, so F4 acts as the Expand button. Otherwise it acts as
                            ' Collapse.
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Return
                    ElseIf e.Alt And e.KeyCode = Keys.F Then
                        ' Perform Filter
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                            ' Focus moves to the button first, then the click handler runs
                            ' directly. The shortcut therefore only works while the button's
                            ' current permission is Enabled, matching what a mouse click could do.
                            _cfg.Fields.FilterPanelFilterButton.Select()
                            ' Nothing is passed for sender and e because FilterButton_Click reads
                            ' neither.
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.L Then
                        ' Clear Filter
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                            ' Same pattern as Alt+F: the shortcut is honoured only when the Clear
                            ' button itself is Enabled.
                            _cfg.Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Return
                    End If
                End With
            Catch ex As Common.Structures.ScreenDataException
                ' Inform user of Screen Error
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Inform user of Screen Error
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' if something has gone seriously awry, usually with cache problems, abort the screen build and display the error message
                If _cfg.IsAbortAndClose Then
                    ' Runs after either catch block, and also after a normal return if the abort
                    ' flag was already set elsewhere.
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        'Handle the REFRESH GRIDS Command for the Grid Tab
        Public Sub RefreshGrids_GridTab(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' The grid is initialised lazily on the first refresh of this tab. Later calls skip
            ' this.
            If Not _cfg.Fields.Grid.IsInitialised Then
                _cfg.Fields.Grid.Initialise()
            End If

            ' The reload is skipped only when all three hold: screen initialised, grid not dirty,
            ' and Grid_DATA still valid. The filter handlers empty Grid_DATA.CacheItem, and that
            ' is what forces the next call into the reload branch.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then
                ' do nothing
            Else
                ' Rebinds the grid from the data layer. The grid's dependency permission is then
                ' set to Enabled so it becomes usable once it holds data.
                _cfg.DataBinder.Refresh_Grid()
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If
        End Sub

        ' Handles the click on one of the Grid ('Edit', 'View', etc) buttons
        Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As String, ByVal row As GridRow)
            ' Dispatches on the button's column name. Each branch first returns when the row has
            ' no SalesOrderID, and unknown names do nothing.
            With _cfg.Fields
                ' Handle different button names..
                Select Case buttonName
                    Case "GRID_EDITSALESORDERBUTTON"
                        ' Rows without a SalesOrderID are ignored, so no details screen opens with
                        ' an empty ID.
                        If row.Value(Fields.Grid_Columns.SalesOrderID) Is Nothing Then Return
                        ' Get the value from the grid
                        App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {.SalesOrderID = row.Value(Fields.Grid_Columns.SalesOrderID)})
                    ' Opens the spare-part list filtered to the row's client. FromDate and ToDate
                    ' are both set to the order's date/time, so the range spans that single value.
                    Case "GRID_VIEWSPAREPARTBUTTON"
                        If row.Value(Fields.Grid_Columns.SalesOrderID) Is Nothing Then Return
                        Dim [imports] As New MIRELIA.Main.Screens.SparePart.List.SpawnParameters
                        [imports].ClientID = row.Value(Fields.Grid_Columns.ClientID)
                        [imports].FromDate = row.Value(Fields.Grid_Columns.OrderDateTime)
                        [imports].ToDate = row.Value(Fields.Grid_Columns.OrderDateTime)
                        App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.SparePart.List.Configuration), [imports])
                    ' Opens the machine list for the row's client, with the row's serial number
                    ' passed as the search text.
                    Case "GRID_VIEWMACHINEBUTTON"
                        If row.Value(Fields.Grid_Columns.SalesOrderID) Is Nothing Then Return
                        Dim [imports] As New MIRELIA.Main.Screens.Machine.List.SpawnParameters
                        [imports].ClientID = row.Value(Fields.Grid_Columns.ClientID)
                        ' The serial-number cell is converted to String. A Nothing cell therefore
                        ' yields a Nothing search text rather than an exception.
                        [imports].DBSearchText = CType(row.Value(Fields.Grid_Columns.SerialNo), String)
                        App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.Machine.List.Configuration), [imports])
                    ' Opens ancillary equipment the same way as spare parts: the row's client, and
                    ' a date range collapsed to the order date/time.
                    Case "GRID_VIEWANCILLARYEQUIPMENTBUTTON"
                        If row.Value(Fields.Grid_Columns.SalesOrderID) Is Nothing Then Return
                        Dim [imports] As New MIRELIA.Main.Screens.AncillaryEquipment.List.SpawnParameters
                        [imports].ClientID = row.Value(Fields.Grid_Columns.ClientID)
                        [imports].FromDate = row.Value(Fields.Grid_Columns.OrderDateTime)
                        [imports].ToDate = row.Value(Fields.Grid_Columns.OrderDateTime)
                        App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.AncillaryEquipment.List.Configuration), [imports])
                End Select
            End With
        End Sub

        'Handles the Row Double Click event of the DataGrid 
        Friend Sub Grid_RowDoubleClick(ByVal sender As System.Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            ' Double-click reuses the Edit button path. Because AndAlso binds tighter than OrElse,
            ' the edit opens when the button is Enabled, or when it is ReadOnly and also neither a
            ' data action nor modal.
            With _cfg.Fields
                ' Call the row button click event
                If Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled OrElse Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditSalesOrderButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditSalesOrderButton.ControlPermissions.IsModal Then Grid_ButtonClick(sender, "GRID_EDITSALESORDERBUTTON", row)
            End With
        End Sub

        ''' <summary>
        ''' Validates the date range, then invalidates the grid cache, marks the filter as applied
        ''' and refreshes the screen. Failed validation shows every reason in one message box and
        ''' changes nothing.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Collect the Filter's Peramaters
                Dim lstReason As New List(Of String)

                ' For example, a From date one day later than the To date adds this reason and
                ' blocks the refresh.
                If .FromDateFilterDatePicker.Value > .ToDateFilterDatePicker.Value Then lstReason.Add("'Order From Date' cannot be after 'Order To Date'")
                If lstReason.Count > 0 Then
                    ' Reasons are joined with line breaks, so each failed rule appears on its own
                    ' line in a single OK box.
                    MessageBoxHelper.ShowOK(String.Join(vbCrLf, lstReason))
                Else
                    ' Force a re-load of the FILTER_PANEL_DATA if any button is pressed
                    Grid_DATA.CacheItem = Nothing

                    ' Set before Refresh so the refresh runs with the filter marked as applied.
                    ' The filter-change handlers reset it to False.
                    _cfg.IsFilterButtonClicked = True

                    ' Blank selector text means the user erased the supplier name. The stored
                    ' SupplierID is cleared so an old supplier does not keep filtering results.
                    If .SupplierIDFilterSelector.Value = "" Then
                        .SupplierID = Nothing
                    End If
                    ' Refresh the screen
                    _cfg.Refresh()
                End If
            End With
        End Sub
        ''' <summary>
        ''' Empties the grid cache, replaces the spawn parameters with fresh defaults, resets every
        ''' filter control, then refreshes. The order matters: defaults and filters must be reset
        ''' before _cfg.Refresh reads them.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' Refresh the Response cache with no filter: no filter = empty = next response is a cache refresh
                Grid_DATA.CacheItem = Nothing

                ' Reset Search fields 
                _cfg.SpawnParameters = New SpawnParameters

                ' Then reset the Filter Panel 
                .OrderTypeIDFilterComboBox.SelectedValue = Nothing
                ' The ID and the selector text are cleared together so the hidden ID and the
                ' visible name cannot disagree.
                .ClientID = Nothing
                .ClientIDFilterSelector.Value = Nothing
                ' The supplier is reset the same way as the client: ID first, then the selector's
                ' text.
                .SupplierID = Nothing
                .SupplierIDFilterSelector.Value = Nothing
                ' The machine filter is also cleared, since machine choices depend on the client
                ' cleared above.
                .MachineIDFilterComboBox.SelectedValue = Nothing
                .OrderStatusIDFilterComboBox.SelectedValue = Nothing
                ' The default From date is six calendar months before APSV.SysDate. With the
                ' null-conditional call, a missing SysDate leaves the From date empty instead of
                ' throwing.
                .FromDateFilterDatePicker.Value = APSV.SysDate?.AddMonths(-6)
                ' An empty To date leaves the upper end of the range open. FilterButton_Click's
                ' From-after-To check then has nothing to compare against.
                .ToDateFilterDatePicker.Value = Nothing

                ' reset the editbox flag after a filter clear
                _cfg.IsFilterButtonClicked = False

                ' Refresh the screen
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Collapses the filter panel through MainForm, then moves focus into the content area so
        ''' keyboard focus does not stay on hidden controls.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Call the MainForm method
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Focus search starts at the content panel's first child and moves forward. The panel
            ' must contain at least one control, or Controls(0) throws.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL), Windows.Forms.TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' Reverse of collapse: the panel is expanded, then focus goes to the first filter control.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            ' Call the MainForm method
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub


        '-------------------------------------------------------------------------------------------------------------------------------------------
        '                                                 User Define Function
        '-------------------------------------------------------------------------------------------------------------------------------------------
        Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            ' Opens the client selector as a modal dialog with no client preselected.
            With _cfg.Fields
                Dim selected_result As ScreenResult = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {.ClientID = Nothing})
                ' Cancel leaves the current client filter untouched.
                If selected_result.Result <> Windows.Forms.DialogResult.Cancel Then
                    ' The ID is stored before the text. If setting the text raises
                    ' ClientIDFilterSelector_TextChanged, that handler then loads machines for the
                    ' new client.
                    .ClientID = CType(selected_result.Fields, Client.Selector.Fields).ClientID
                    .ClientIDFilterSelector.Value = CType(selected_result.Fields, Client.Selector.Fields).ClientName
                End If
            End With
        End Sub

        Public Sub SupplierIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' Same flow as the client selector: a modal dialog with no supplier preselected.
                Dim selected_result As ScreenResult = App.MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters With {.SupplierID = Nothing})

                If selected_result.Result <> Windows.Forms.DialogResult.Cancel Then
                    ' The ID is assigned before the display name, as with the client.
                    ' FilterButton_Click later clears this ID if the name is erased.
                    .SupplierID = CType(selected_result.Fields, Supplier.Selector.Fields).SupplierID
                    .SupplierIDFilterSelector.Value = CType(selected_result.Fields, Supplier.Selector.Fields).SupplierName
                End If
            End With
        End Sub

#Region "Filter Events"
        ''' <summary>
        ''' The filter-change handlers below share one body: re-evaluate the filters, set the Filter
        ''' button's modal permission, drop the cached grid data, and once initialised hide the
        ''' stale results.
        ''' </summary>
        Public Sub OrderTypeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try ' Changes to a Filter should re-enable the FilterButton
                With _cfg.Fields
                    ' Filters_IsValid decides whether Filter may be pressed. For example, an
                    ' invalid combination disables the button until another change makes the set
                    ' valid again.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    ' Force a re-load of the FILTER_PANEL_DATA if any button is pressed
                    Grid_DATA.CacheItem = Nothing

                    ' During the initial screen build, filter values get set before IsInitialised
                    ' is true. This guard keeps those changes from hiding the content panel.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' if something has gone seriously awry, usually with cache problems, abort the screen build and display the error message
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Lookup list changed
        ''' </summary>
        Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try ' Changes to a Filter should re-enable the FilterButton
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If
                    ' Any change of client invalidates the chosen machine, because the machine
                    ' list is loaded per client below.
                    .MachineIDFilterComboBox.SelectedValue = Nothing

                    ' A client ID loads that client's machines into the combo. Without one, the
                    ' combo is cleared and made read-only.
                    If .ClientID IsNot Nothing Then
                        ' Set up the model filter as this changes
                        FILTER_PANEL_DATA.MachineID_CACHEITEM = Common.Helpers.APSV.DataLayer.Machine_SimpleList.Get(.ClientID)
                        ' A failed data-layer call becomes a ScreenDataException. The catch below
                        ' turns it into an abort with the error details, and Finally shows the
                        ' critical-error screen.
                        If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False)
                        ' WFSV.IsSuppressEvents is raised only while the combo is refilled and
                        ' lowered straight after.
                        WFSV.IsSuppressEvents = True
                        ' The combo's value member is the machine ID column and its display member
                        ' is the full machine name.
                        .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)
                        WFSV.IsSuppressEvents = False
                        ' The combo becomes selectable only after it holds this client's machines.
                        .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        ' Ensure Machine is clear 
                        .MachineIDFilterComboBox.Clear()
                        ' Read-only stops a machine from being chosen while no client is set.
                        .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                    End If

                    ' Force a re-load of the FILTER_PANEL_DATA if any button is pressed
                    Grid_DATA.CacheItem = Nothing

                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' if something has gone seriously awry, usually with cache problems, abort the screen build and display the error message
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Same validity, cache and visibility handling as the other filters. Unlike the client
        ''' selector, nothing dependent is reloaded when the supplier changes.
        ''' </summary>
        Public Sub SupplierIDFilterSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try ' Changes to a Filter should re-enable the FilterButton
                With _cfg.Fields
                    ' The supplier text can change from typing or from the selector dialog, and
                    ' both paths re-check validity here.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If
                    ' Force a re-load of the FILTER_PANEL_DATA if any button is pressed
                    Grid_DATA.CacheItem = Nothing
                    ' After initialisation, any supplier edit hides the grid until Filter is
                    ' pressed again.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' if something has gone seriously awry, usually with cache problems, abort the screen build and display the error message
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Machine changes need no dependent reload, only the shared re-validation and cache
        ''' invalidation.
        ''' </summary>
        Public Sub MachineIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try ' Changes to a Filter should re-enable the FilterButton
                With _cfg.Fields
                    ' This also runs when ClientIDFilterSelector_TextChanged sets the machine
                    ' value to Nothing, unless events are suppressed at that moment.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    ' Force a re-load of the FILTER_PANEL_DATA if any button is pressed
                    Grid_DATA.CacheItem = Nothing

                    ' Hiding the content panel here stops results for the old machine from staying
                    ' visible.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' if something has gone seriously awry, usually with cache problems, abort the screen build and display the error message
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Order-status changes follow the shared filter-change pattern unchanged.
        ''' </summary>
        Public Sub OrderStatusIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try ' Changes to a Filter should re-enable the FilterButton
                With _cfg.Fields
                    ' Enabling or disabling the Filter button through its modal permission is what
                    ' gates both clicks and the Alt+F shortcut.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If

                    ' Force a re-load of the FILTER_PANEL_DATA if any button is pressed
                    Grid_DATA.CacheItem = Nothing

                    ' Only a user change after the first build hides the results panel and resets
                    ' the applied-filter flag.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' if something has gone seriously awry, usually with cache problems, abort the screen build and display the error message
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Fires on every From-date change. The range-order check itself is left to
        ''' FilterButton_Click.
        ''' </summary>
        Public Sub FromDateFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try ' Changes to a Filter should re-enable the FilterButton
                With _cfg.Fields
                    ' Filters_IsValid is re-run on each date edit, so the Filter button can turn
                    ' on or off as the user types.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If
                    ' Force a re-load of the FILTER_PANEL_DATA if any button is pressed
                    Grid_DATA.CacheItem = Nothing
                    ' After the screen is built, a new From date hides the grid until Filter is
                    ' pressed.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' if something has gone seriously awry, usually with cache problems, abort the screen build and display the error message
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        ''' <summary>
        ''' Mirrors the From-date handler for the To-date picker.
        ''' </summary>
        Public Sub ToDateFilterDatePicker_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try ' Changes to a Filter should re-enable the FilterButton
                With _cfg.Fields
                    ' The Filter button's state tracks each To-date edit through Filters_IsValid.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If
                    ' Force a re-load of the FILTER_PANEL_DATA if any button is pressed
                    Grid_DATA.CacheItem = Nothing
                    ' As with the From date, results are hidden once the screen is initialised and
                    ' the To date changes.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, , ex)
            Finally
                ' if something has gone seriously awry, usually with cache problems, abort the screen build and display the error message
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub
#End Region
        ''' <summary>
        ''' On leaving the picker, a From date outside its MinValue..MaxValue range is reported in
        ''' dd/MM/yyyy form and cleared. An empty value is skipped.
        ''' </summary>
        Public Sub FromDateFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' The IsNot Nothing test keeps an empty picker from being compared against the
                ' range.
                If .FromDateFilterDatePicker.Value IsNot Nothing AndAlso .FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Order From Date' cannot be before {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MinValue))
                    .FromDateFilterDatePicker.Value = Nothing
                End If
                ' If the first check already cleared the value, this second check is skipped, so
                ' at most one message is shown.
                If .FromDateFilterDatePicker.Value IsNot Nothing AndAlso .FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Order From Date' cannot be after {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MaxValue))
                    ' Clearing the From date leaves the lower end of the range open, not reset to
                    ' a default.
                    .FromDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same range enforcement as the From-date Leave handler, for the To date.
        ''' </summary>
        Public Sub ToDateFilterDatePicker_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                ' A value below MinValue is reported and cleared.
                If .ToDateFilterDatePicker.Value IsNot Nothing AndAlso .ToDateFilterDatePicker.Value < .ToDateFilterDatePicker.MinValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Order To Date' cannot be before {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MinValue))
                    .ToDateFilterDatePicker.Value = Nothing
                End If
                ' Runs only if the value survived the lower-bound check. At most one message
                ' appears per Leave.
                If .ToDateFilterDatePicker.Value IsNot Nothing AndAlso .ToDateFilterDatePicker.Value > .ToDateFilterDatePicker.MaxValue Then
                    MessageBoxHelper.ShowOK(String.Format("'Order To Date' cannot be after {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MaxValue))
                    ' An empty To date leaves the upper end of the range open.
                    .ToDateFilterDatePicker.Value = Nothing
                End If
            End With
        End Sub
    End Class
End Namespace
