Imports System.Windows.Forms
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.BLL.Validators
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Telerik.WinControls.UI

Namespace SalesOrder.List
''' <summary>
''' Loads the sales order grid and the filter panel from the screen's Configuration and decides
''' which controls are enabled.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration

    Public Property IsDirty As Boolean = False

#Region "Constructor"

    'Primary Constructor
    Public Sub New(configuration As Configuration)

        'Retain the Configuration object for future reference
        _cfg = configuration

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Reloads the grid with the current filters, merges in rows from a failed background save, and
    ''' sets the error button and dirty state.
    ''' </summary>
    Public Sub Refresh_Grid()

        With _cfg.Fields
            'Query the Grid data
            Grid_DATA.CacheItem = APSV.DataLayer.SalesOrder_List.Get(
                .FromDateFilterDatePicker.Value,
                .ToDateFilterDatePicker.Value,
                .ClientID,
                .MachineIDFilterComboBox.SelectedValue,
                .OrderStatusIDFilterComboBox.SelectedValue,
                .OrderTypeIDFilterComboBox.SelectedValue,
                .SupplierID)

            'Throw an error if the data is invalid
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            'Set the runtime permission
            .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            Dim dtGridData As DataTable = Grid_DATA.CacheItem.Data

            ' These flag columns must be added before the error rows are merged, because the merge
            ' copies whole ItemArrays and needs the same column count and order. Loaded rows
            ' default to valid, not deleted, unchanged and error-free.
            dtGridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            dtGridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dtGridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dtGridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            dtGridData.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'Check if the Grid has Error Data (from an Async process)
            If .Grid.ErrorData IsNot Nothing Then

                Dim rowStrings As New List(Of String)

                For Each rw As DataRow In .Grid.ErrorData.Rows

                    ' A missing SalesOrderID reads as Nothing, which marks the row as a failed
                    ' insert.
                    Dim intIDX As Integer? = rw.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderID.ColumnName)

                    'IDX means the row is still present in the grid (it was updated)
                    If intIDX.HasValue Then

                        Dim filteredRows = dtGridData.Rows.Cast(Of Object)().Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) (row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderID.ColumnName) = intIDX)).Select(Function(row) row)

                        If Not filteredRows.Any() Then
                            'Record the rows that could no longer be processed
                            Dim errText As String = rw.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)

                            ' Only the error text from the first "*" onward goes into the message.
                            rowStrings.Add(String.Format("{0}: {1}{2}{3}",
                                                         Fields.Grid_Columns.SalesOrderID.ColumnName, intIDX, vbCrLf,
                                                         If(errText?.Contains("*"), errText.Substring(errText.IndexOf("*")) & vbCrLf, "")))

                        Else:
                            ' A failed update replaces every value of the first loaded row with
                            ' the same SalesOrderID, so the grid shows the user's unsaved values
                            ' and error flags instead of the stored ones.
                            dtGridData.Rows(dtGridData.Rows.IndexOf(filteredRows(0))).ItemArray = rw.ItemArray
                        End If
                    Else:
                        ' it was inserted
                        Dim addrow As DataRow = dtGridData.NewRow()
                        addrow.ItemArray = rw.ItemArray
                        ' Failed inserts have no SalesOrderID and go to the top. Each one is
                        ' inserted at index 0, so several of them end up in reverse order of
                        ' ErrorData.
                        dtGridData.Rows.InsertAt(addrow, 0)
                    End If
                Next

                If rowStrings.Count > 0 Then MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowStrings.ToArray())))

                'Enable the Error Button if the error data has not been cleared
                If .Grid.ErrorData.Rows.Count > rowStrings.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If

                ' Merged error rows hold unsaved changes, so the grid must stay dirty.
                .Grid.IsDirty = True

            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

                'Flag the ToolStrip as clean
                .Grid.IsDirty = False
            End If

            ' Cleared so the same errors are merged only once; the next refresh shows stored data
            ' only.
            .Grid.ErrorData = Nothing

            'Databind the Grid's Data
            .Grid.RefreshGrid(dtGridData)

            ' Applied after databinding so the permission also covers the newly bound rows.
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Sub RefreshMainFilters()

        With _cfg.Fields

            'Suppress events to avoid recursive triggers
            WFSV.IsSuppressEvents = True
            Try

            'Reset the MainFiltersPanel only if the screen has fully loaded
            If Not _cfg.IsInitialised Then

                'Reset the Main Filters before loading them
                .OrderTypeIDFilterComboBox.SelectedValue = Nothing

                ' These are reset only while the screen is not yet initialised; later refreshes
                ' keep the user's filters.
                .ClientID = Nothing
                .SupplierID = Nothing
                .MachineIDFilterComboBox.SelectedValue = Nothing
                .OrderStatusIDFilterComboBox.SelectedValue = Nothing

                .FromDateFilterDatePicker.Value = Nothing
                .ToDateFilterDatePicker.Value = Nothing
            End If

            'Load the Filter Panel Data
            FILTER_PANEL_DATA.OrderTypeID_CACHEITEM = APSV.DataLayer.OrderType.Get()

            'Throw an error if the data is invalid
            If Not FILTER_PANEL_DATA.OrderTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OrderTypeID_CACHEITEM)

            'Initialise the OrderTypeID_ComboBox object
            .OrderTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OrderTypeID_CACHEITEM.Data, OrderType.Fields.ORDERTYPEID, OrderType.Fields.ORDERTYPENAME)

            'Load the Filter Panel Data
            FILTER_PANEL_DATA.OrderStatusID_CACHEITEM = APSV.DataLayer.OrderStatus.[Get]()

            'Throw an error if the data is invalid
            If Not FILTER_PANEL_DATA.OrderStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.OrderStatusID_CACHEITEM)

            'Initialise the OrderStatusID_ComboBox object
            .OrderStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OrderStatusID_CACHEITEM.Data, OrderStatus.Fields.ORDERSTATUSID, OrderStatus.Fields.ORDERSTATUSNAME)

            ' Before initialisation, and unless the screen was spawned with a call value, From
            ' Date defaults to six months before the system date. For example, a system date of 15
            ' Sep gives 15 Mar.
            If Not _cfg.IsInitialised Then

                'Initialise the FromDate filter if no value was set
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then .FromDateFilterDatePicker.Value = APSV.SysDate?.AddMonths(-6)

            End If

            ' Machines are listed per client, so without a client the machine filter is cleared
            ' and read-only.
            If .ClientID IsNot Nothing Then

                'Load the Filter Panel Data
                FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID)

                'Throw an error if the data is invalid
                If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM)

                'Initialise the Machine_ComboBox object
                .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, MIRELIA.Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEID, MIRELIA.Common.DAL.Silos.Machine_SimpleList.Fields.MACHINEFULLNAME)

                'Enable the Machine ComboBox
                .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            Else
                'Clear the Machine ComboBox data
                .MachineIDFilterComboBox.SelectedValue = Nothing

                'Disable the Machine ComboBox
                .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            End If

            ' Display names are looked up only after the IDs are final, since the reset above may
            ' have cleared them.
            ClientIDFilterSelector_SetDisplayValue()

            SupplierIDFilterSelector_SetDisplayValue()

            Finally
                'Un-suppress events now that updates to the controls have finished
                WFSV.IsSuppressEvents = False
            End Try

            'Enable/disable the Filter Button based on whether the filter values are valid
            If _cfg.DataBinder.Filters_IsValid() Then
                ' Checked after events are un-suppressed, so this decision sees the final control
                ' values.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If

        End With

    End Sub

    ''' <summary>
    ''' Only the two dates are checked. A value equal to MinValue or MaxValue is valid.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean

        With _cfg.Fields

            'Verify the From Date
            If .FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue Then Return False
            If .FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue Then Return False

            'Verify the To Date
            If .ToDateFilterDatePicker.Value < .ToDateFilterDatePicker.MinValue Then Return False
            If .ToDateFilterDatePicker.Value > .ToDateFilterDatePicker.MaxValue Then Return False

        End With

        Return True
    End Function

    Public Sub ClientIDFilterSelector_SetDisplayValue()
        With _cfg.Fields

            If .ClientID IsNot Nothing Then

                'Get the current display value as it's not ideal to store an item's name in the DB unless totally necessary
                Dim clientResult = APSV.DataLayer.Client_Search.Get(Nothing, .ClientID)
                If Not clientResult.Success Then Throw New ScreenDataException(clientResult)
                Dim dt As DataTable = clientResult.Data

                ' An ID with no matching client leaves the selector empty rather than showing a
                ' stale name.
                If GeneralHelpers.IsNotEmpty(dt) Then
                    .ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(MIRELIA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString()
                    Return
                End If
            End If

            ' Reached when no client is set or the lookup found no row.
            .ClientIDFilterSelector.Value = Nothing

        End With
    End Sub

    Public Sub SupplierIDFilterSelector_SetDisplayValue()
        With _cfg.Fields

            If .SupplierID IsNot Nothing Then

                'Get the current display value as it's not ideal to store an item's name in the DB unless totally necessary
                Dim dt As DataTable = APSV.DataLayer.Supplier_Search.Get(Nothing, .SupplierID).Data

                ' An ID with no matching supplier leaves the selector empty rather than showing a
                ' stale name.
                If GeneralHelpers.IsNotEmpty(dt) Then
                    .SupplierIDFilterSelector.Value = dt.Rows(0).Field(Of String)(MIRELIA.Common.DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString()
                    Return
                End If
            End If

            .SupplierIDFilterSelector.Value = Nothing

        End With
    End Sub

#End Region

End Class
End Namespace
