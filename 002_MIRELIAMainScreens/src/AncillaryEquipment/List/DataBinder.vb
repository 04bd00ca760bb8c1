' Loads ancillary sales-order-line rows into the list grid and manages the filter panel that
' drives that load. RefreshMainFilters clears the filters and seeds them from spawn parameters
' before the configuration is initialised, fills the machine range list and, once a client and a
' range are both chosen, the dependent machine list; it then enables the filter button through
' Filters_IsValid. Refresh_Grid fetches rows with the current filter values, adds bookkeeping
' columns, merges any validation error rows still held on the grid, and rebinds. State is shared
' through the configuration's Fields and the Grid_DATA and FILTER_PANEL_DATA cache items. Any
' unsuccessful server result raises ScreenDataException.
Imports MIRELIA.Common
Imports MIRELIA.Common.CustomExceptions
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace AncillaryEquipment.List
Public Class DataBinder

    ''' <summary>
    ''' Gives access to the screen's fields, spawn parameters, initialisation flag and, in
    ''' RefreshMainFilters, this binder itself through _cfg.DataBinder.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' None of the methods here set this flag; Refresh_Grid sets the grid's own IsDirty instead.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

    Public Sub Refresh_Grid()
        With _cfg.Fields

            'HERE YOU'RE DEFINING THE DATA YOU GOT THE ITEM FOR. ALSO CACHE THE ITEM VALUE

            Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_AncillaryList.Get(
            .DBSearchTextFilterTextBox.Value,
            DirectCast(.FromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value,
            DirectCast(.ToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value,
            .ClientID, .MachineIDFilterComboBox.SelectedValue, .MachineRangeIDFilterComboBox.SelectedValue)


            'HERE YOU'RE CONFIRMING THAT THE ITEM RELEASED FROM SERVER ENDED WITH A VALIDATION CHECK - IT WAS HANDLED CORRECTLY. IF NOT, AN EXCEPTION IS THROWN

            If Not Grid_DATA.CacheItem.Success Then
                ' Thrown before columns are added or the grid is rebound, so a failed load leaves
                ' the grid's current rows and its ErrorData in place.
                Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
            End If

            ' Takes effect only when ApplyPermissionType runs at the end, after the new data is
            ' bound.
            .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled


            'DEFINE RELEVANT VARIABLES 

            Dim data = Grid_DATA.CacheItem.Data

            'ADD ADDITIONAL COLUMNES TO THE DATA RETRIEVED FROM SERVER
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            ' With ISVALID above, these defaults mark every fetched row as valid, not deleted,
            ' unchanged and error-free. Error rows copied in below replace whole rows through
            ' ItemArray, so their values must line up with this extended column layout.
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'IF ERRORS HAVE BEEN PRODUCED (users tried saving data and some validation checks did not pass) INSERT THE NEW ROWS UNDER THE VALIDATION SCREEN TO THE RETRIEVED DATA
            'THIS PART OF THE MODULE RUNS IN EVERY REFRESH, NOT ONLY IN SAVE RUNTIME

            If .Grid.ErrorData IsNot Nothing Then

                    ' Collects a message for each error row whose record is missing from the fresh
                    ' data; such rows cannot be shown on the grid.
                    Dim BadRows = New System.Collections.Generic.List(Of String)
                    For Each errorRow As DataRow In DirectCast(.Grid.ErrorData.Rows, IEnumerable)


                        'IF ROW IS A NEW ROW ADD TO TOP OF THE LIST AND CONTINUE


                        Dim salesOrderLineID As Int32?
                        ' A non-null SalesOrderLineID means the error row belongs to an existing
                        ' record and is matched against the fetched rows. A null ID marks a new
                        ' unsaved row, which the Else branch inserts instead.
                        If errorRow.Field(Of Int32?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) IsNot Nothing Then
                            salesOrderLineID = errorRow.Field(Of Int32?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)

                            'IF ROW IS AN EXISTING ROW CHECK IF IT'S NONE PERSISTENT OR UNCHANGED

                            Dim LoadedGridRow = data.Rows.Cast(Of Object).Select(Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Int32?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = salesOrderLineID).Select(Function(row) row)

                            'IF THE ERROR ROW IS NOT PERSISTENT, UNCHANGED OR HAS BEEN DELETED BY ANOTHER USER, RECORD IT FOR LATER NOTIFICATION (when all rows will be scanned and the final report produced the report will be issued to the user)

                            If Not LoadedGridRow.Any Then
                                ' Example: ID 42 with error text "x *Qty missing" adds the ID
                                ' column name, ": 42", a line break, then "*Qty missing" and
                                ' another line break.
                                Dim errorColumnBuffer = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Only the error text from its first "*" onward goes into the
                                ' message; a text with no "*" adds nothing.
                                BadRows.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {salesOrderLineID}{vbCrLf}{If(errorColumnBuffer?.Contains("*"), errorColumnBuffer.Substring(errorColumnBuffer.IndexOf("*")) & vbCrLf, "")}")

                                ' The unmatched error row is reported only, never added to the
                                ' grid.
                                Continue For
                            End If

                            'UPDATE THE RELEVANT ROW DATA IN ORDER TO DISPLAY THE ERROR

                            Dim indexOfRow = data.Rows.IndexOf(LoadedGridRow(0))
                            ' Only the first match is used. Its values, including the error flags
                            ' and text, overwrite the freshly fetched values so the user's pending
                            ' edits reappear.
                            data.Rows(indexOfRow).ItemArray = errorRow.ItemArray
                        Else
                            ' New rows all go in at index 0, so they end up above the fetched rows
                            ' and in reverse order. Error rows A then B display as B, A.
                            Dim newRow = data.NewRow()
                            newRow.ItemArray = errorRow.ItemArray
                            data.Rows.InsertAt(newRow, 0)
                        End If

                    Next

                ' The message is shown only after the whole loop, so one box lists every unmatched
                ' row.
                If BadRows.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & vbCrLf + vbCrLf + "Rows affected:" & vbCrLf + vbCrLf & String.Join(vbCrLf, BadRows.ToArray()), False)
                    End If

                ' The error button is usable only if at least one error row reached the grid. With
                ' 3 error rows and 3 unmatched it is Disabled; with 3 error rows and 1 unmatched
                ' it is ReadOnly.
                If .Grid.ErrorData.Rows.Count > BadRows.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If
                ' The grid counts as dirty whenever error data existed, even if every error row
                ' was unmatched.
                .Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                ' With no pending errors the grid holds only server data, so nothing is unsaved.
                .Grid.IsDirty = False
            End If

            'ADD DATA TO THE GRID AND APPEND ANY NEW COLUMNS 

            .Grid.ErrorData = Nothing
            ' Setting ErrorData to Nothing just before this call means each set of errors is
            ' merged only once; the next refresh shows plain server data unless new errors are
            ' set.
            .Grid.RefreshGrid(data, Nothing)

            ' Applies the runtime Enabled state and the error button's design permission set
            ' above.
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Suppresses events while filter values are set in code, so change handlers do not
            ' fire part-way through. The Finally block turns suppression off again even when a
            ' ScreenDataException is thrown.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try

            ' This method never sets IsInitialised. While the flag is false, every call clears all
            ' filters and then reapplies any spawn values.
            If Not _cfg.IsInitialised Then
                .ClientID = Nothing
                .MachineRangeIDFilterComboBox.SelectedValue = Nothing
                .MachineIDFilterComboBox.SelectedValue = Nothing
                DirectCast(.FromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value = Nothing
                DirectCast(.ToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing
            End If

            'IF SPAWN PARAMETERS PASSED TO CALL ON THE FIRST CALL POPULATE THE FILTERS WITH THE VALUES PASSED
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .ClientID = _cfg.SpawnParameters.ClientID
                End If
            End If

            'FILL THE FIELDS WITH DATA
            FILTER_PANEL_DATA.MachineRangeID_CACHEITEM = APSV.DataLayer.MachineRange.Get(False, Nothing)
            If Not FILTER_PANEL_DATA.MachineRangeID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.MachineRangeID_CACHEITEM, False, False)
            End If
            ' The range list is rebuilt on every call. The spawn range is selected only after
            ' Initialize, so its value is already among the items.
            .MachineRangeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineRangeID_CACHEITEM.Data, Silos.MachineRange.Fields.MACHINERANGEID, Silos.MachineRange.Fields.MACHINERANGENAME)
            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    .MachineRangeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.MachineRangeID
                End If
            End If

            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    DirectCast(.FromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value = _cfg.SpawnParameters.FromDate
                End If
            End If

            If Not _cfg.IsInitialised Then
                If _cfg.SpawnParameters.HasSpawnCallValue Then
                    DirectCast(.ToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value = _cfg.SpawnParameters.ToDate
                End If
            End If

            ' The machine list depends on both client and machine range. If either is missing, the
            ' selected machine is cleared and the combo becomes read-only. For example, choosing a
            ' client with no range clears the machine.
            If .ClientID IsNot Nothing And .MachineRangeIDFilterComboBox.SelectedValue IsNot Nothing Then
                FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, False, Nothing, .MachineRangeIDFilterComboBox.SelectedValue)
                If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False, False)
                End If
                .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)

                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .MachineIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.MachineID
                    End If
                End If

                ' Dependency permission allows a machine to be picked once its list has been
                ' loaded for the current client and range.
                .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            Else
                .MachineIDFilterComboBox.SelectedValue = Nothing
                .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            End If

            ' Runs while events are still suppressed, so setting the selector's text does not
            ' trigger its handlers.
            ClientIDFilterSelector_SetDisplayValue()

            Finally
                CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try
            'IF THE USER HAS ENTERED FILTERS DATA - ENABLE SEARCHING
            If _cfg.DataBinder.Filters_IsValid Then
                ' Checked after event suppression ends. Filters_IsValid also sets or clears the
                ' validation label through Filters_IsSelected.
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If
        End With
    End Sub

    ''' <summary>
    ''' An empty date passes the range checks; a set date outside its picker's MinValue to MaxValue
    ''' range fails. After those checks, at least one filter must be selected.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            If DirectCast(.FromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value.HasValue AndAlso DirectCast(.FromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value < DirectCast(.FromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).MinValue Then Return False
            If DirectCast(.FromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value.HasValue AndAlso DirectCast(.FromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value > DirectCast(.FromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).MaxValue Then Return False

            If DirectCast(.ToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value.HasValue AndAlso DirectCast(.ToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value < DirectCast(.ToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).MinValue Then Return False
            If DirectCast(.ToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value.HasValue AndAlso DirectCast(.ToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value > DirectCast(.ToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).MaxValue Then Return False

            If Not Filters_IsSelected() Then Return False

            Return True
        End With
    End Function

    ''' <summary>
    ''' Clears the validation label first and returns at the first filter that has a value. The
    ''' label text is set only when every filter is empty, so calling this method updates the UI.
    ''' </summary>
    Public Function Filters_IsSelected() As Boolean
        With _cfg.Fields
            .Filter_ValidationLabel.Caption = ""
            If .ClientID IsNot Nothing Then Return True
            If .MachineRangeIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If .MachineIDFilterComboBox.SelectedValue IsNot Nothing Then Return True
            If DirectCast(.FromDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value IsNot Nothing Then Return True
            If DirectCast(.ToDateFilterDatePicker, CloudStreet.WinForms.Controls.DateTimePickers.DatePicker).Value IsNot Nothing Then Return True
            If Not .DBSearchTextFilterTextBox.Value Is Nothing Then Return True
            .Filter_ValidationLabel.Caption = "Please select at least one filter"
            Return False

        End With
    End Function

    Public Sub ClientIDFilterSelector_SetDisplayValue()
        With _cfg.Fields
            If .ClientID IsNot Nothing Then
                ' Looks the client up by ID alone and shows the name from the first returned row;
                ' no rows, or no client, blanks the selector.
                Dim clientResult = APSV.DataLayer.Client_Search.Get(Nothing, .ClientID)
                If Not clientResult.Success Then Throw New ScreenDataException(clientResult, False, False)
                Dim clientData = clientResult.Data
                If GeneralHelpers.IsNotEmpty(clientData) Then
                    .ClientIDFilterSelector.Value = clientData.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString
                Else
                    .ClientIDFilterSelector.Value = Nothing
                End If
            Else
                .ClientIDFilterSelector.Value = Nothing
            End If
        End With
    End Sub

End Class
End Namespace
