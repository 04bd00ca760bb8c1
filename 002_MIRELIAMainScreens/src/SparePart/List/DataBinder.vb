Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Main.Screens.SparePart.List.Fields
Imports CloudStreet.WinForms.Helpers

Namespace SparePart.List

  ''' <summary>
  ''' Class for binding the data that will be displayed on the screen.
  ''' </summary>
  Public Class DataBinder

#Region " Variables "

    '/ A reference to the ConfigurationClass in which the Databinder instantiates.
    Private ReadOnly _cfg As Configuration

#End Region

#Region " Properties "

    '/ Returns True if the screen is dirty (has unsaved modifications).
    Public Property IsDirty As Boolean = False

#End Region

#Region "Constructors"

    '/ Required constructor to link the Configuration class to the DataBinder
    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

#End Region

#Region "Actions"

    ''' <summary>
    ''' Refresh the data on the grid - pulling all the data out of the Business Framework and putting it into the grid.
    ''' 
    ''' A NOTE ON ERRORS:
    ''' IF AN ERROR OCCURS, AN EXCEPTION WILL BE RAISED.
    ''' ALSO MAKE SURE YOUR ERROR MESSAGES BEING DISPLAYED TO THE USER ARE MEANINGFUL!
    ''' </summary>
    Public Sub Refresh_Grid()

      With _cfg.Fields
        '/******************************************************************************************
        'Populate the grid with the data from the framework.
        'Pass in Nothing much here because the only filters are those on the filterpanel.
        Grid_DATA.CacheItem = APSV.DataLayer.SalesOrderLine_SparePartList.Get(
          .DBSearchTextFilterTextBox.Value,
          .FromDateFilterDatePicker.Value,
          .ToDateFilterDatePicker.Value,
          .ClientID,
          .MachineIDFilterComboBox.SelectedValue,
          .MachineRangeIDFilterComboBox.SelectedValue
        )
        '/******************************************************************************************
        'Check the CACHEITEM for errors
        If Not Grid_DATA.CacheItem.Success Then
          ' Throwing here skips the clearing of ErrorData further down, so the pending error rows
          ' are still there for the next refresh.
          Throw New Structures.ScreenDataException(Grid_DATA.CacheItem)
        End If
        '/******************************************************************************************
        .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        '/******************************************************************************************
        'Get the result table and add the state columns used by the grid
        Dim DataResponse As System.Data.DataTable = Grid_DATA.CacheItem.Data
        Dim DRCColumns = DataResponse.Columns
        ' These columns are added after the load and before the error rows are copied in. Rows
        ' already in the table take the default value, so every loaded row starts valid, unchanged
        ' and without an error.
        DRCColumns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        DRCColumns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        DRCColumns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        DRCColumns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        DRCColumns.Add(New System.Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        '/******************************************************************************************
        'If there is error data being passed from the BusinessLogic:
        'Here examine each passed back error row
        'Find the record on the grid so we know that it still exists...
        'In this instance, link the error text of the ED row to the row on the grid.
        If .Grid.ErrorData IsNot Nothing Then
          Dim invalidRowsList As New List(Of String)
          For Each row As System.Data.DataRow In .Grid.ErrorData.Rows
            '/******************************************************************************************
            'Foreach errorrow on the grid, find the matching row on the datagrid (check nothing has been deleted)
            'Link the error text, append it to what exists and then set the row back in the grid so we can see it
            'Current ID of the error row from the grid
            Dim currentErrorGridRecordID As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName)
            '/******************************************************************************************
            'Find rows on the grid with the same ID as what was passed back
            If currentErrorGridRecordID.HasValue Then
              ' The query runs each time it is used, here at the Any check and again when the
              ' first match is taken. A grid row whose SalesOrderLineID is empty never matches,
              ' because a comparison with Nothing is not True. When several rows share the ID,
              ' only the first one is replaced.
              Dim rows_with_matched_id As IEnumerable(Of DataRow) _
                = (From row_to_compare As DataRow In DataResponse.Rows Where row_to_compare.Field(Of Integer?)(Fields.Grid_Columns.SalesOrderLineID.ColumnName) = currentErrorGridRecordID _
                  Select row_to_compare)

              If Not rows_with_matched_id.Any Then
                'Append the Error to the string list to display to the user
                Dim row_error_string As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                ' Each entry shows the line ID, then the error text from the first "*" onward.
                invalidRowsList.Add($"{Fields.Grid_Columns.SalesOrderLineID.ColumnName}: {currentErrorGridRecordID}{vbCrLf}{If(row_error_string?.Contains("*"), row_error_string.Substring(row_error_string.IndexOf("*")) + vbCrLf, "")}")
              Else
                ' ItemArray is copied by position, so the error table must have the same columns
                ' in the same order as this table after the five state columns above are added.
                ' The whole row is replaced, so the user's unsaved values and the error text both
                ' come back onto the grid.
                DataResponse.Rows(DataResponse.Rows.IndexOf(rows_with_matched_id(0))).ItemArray = row.ItemArray
              End If

            Else
              ' A record that has no ID value is inserted at the top of the grid
              Dim new_row As DataRow = DataResponse.NewRow()
              new_row.ItemArray = row.ItemArray
              ' Rows without an ID are new rows that were never saved. Each one is put at index 0,
              ' so with error rows A then B the grid shows B above A.
              DataResponse.Rows.InsertAt(new_row, 0)

            End If
          Next

          If invalidRowsList.Count > 0 Then
            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, invalidRowsList.ToArray)}", False)
          End If

          '/******************************************************************************************
          'Set the state of the clear error button depending on the number of errors remaining.
          If .Grid.ErrorData.Rows.Count > invalidRowsList.Count Then
            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          Else
            Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If

          ' The grid now holds restored values that were never saved, so it is marked dirty.
          .Grid.IsDirty = True

        Else
          '/******************************************************************************************
          'Hide the Clear Error button if there are no errors
          Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          .Grid.IsDirty = False

        End If

        ' Cleared once applied so a later refresh does not apply the same errors again.
        .Grid.ErrorData = Nothing

        '/*****************************************************************************************************
        'Refresh the grid nominating the datatable as the datastore
        .Grid.RefreshGrid(DataResponse)

        ' Applied after the grid refresh so the permission settings made above take effect.
        .Grid.ControlPermissions.ApplyPermissionType()

        '/******************************************************************************************

      End With

    End Sub

    ''' <summary>
    ''' Refresh the filters - setting default values if any in place.
    ''' </summary>
    Public Sub RefreshMainFilters()

      With _cfg.Fields

        ' From here on, values are set in code. Events are suppressed so change handlers do not
        ' react to each one. They are turned back on before the filter check below.
        WFSV.IsSuppressEvents = True
        Try

        '/******************************************************************************************
        'If the screen has not yet been initialized - load default values into all mandatory fields.
        If Not _cfg.IsInitialised Then
          .ClientID = Nothing
          .MachineRangeIDFilterComboBox.SelectedValue = Nothing
          .MachineIDFilterComboBox.SelectedValue = Nothing
          .FromDateFilterDatePicker.Value = Nothing
          .ToDateFilterDatePicker.Value = Nothing
          .DBSearchTextFilterTextBox.Value = Nothing
        End If

        '/******************************************************************************************
        'If the spawn parameters have values - ensure that they overwrite the default values above.
        If Not _cfg.IsInitialised Then
          ' Runs only on the first load, after the defaults, so spawn values override them.
          If _cfg.SpawnParameters.HasSpawnCallValue Then
            .ClientID = _cfg.SpawnParameters.ClientID
          End If
        End If

        '/******************************************************************************************
        'Get the MachineRangeID information from the APS system, pass the data into the combobox and refresh the binding.
        'Pass in false here because we only want the enabled records in the list.
        FILTER_PANEL_DATA.MachineRangeID_CACHEITEM = APSV.DataLayer.MachineRange.Get(False, Nothing)
        If Not FILTER_PANEL_DATA.MachineRangeID_CACHEITEM.Success Then
          Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.MachineRangeID_CACHEITEM)
        End If
        '/* NOTE TO DEVELOPERS */
        'Set the list on the combobox to be the same as the result of the query to the dal
        .MachineRangeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineRangeID_CACHEITEM.Data, DAL.Silos.MachineRange.Fields.MACHINERANGEID, DAL.Silos.MachineRange.Fields.MACHINERANGENAME)
        If Not _cfg.IsInitialised Then
          If _cfg.SpawnParameters.HasSpawnCallValue Then
            ' The spawn value is set only after Initialize has loaded the list.
            .MachineRangeIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.MachineRangeID
          End If
        End If

        '/*************************************************************************************************************
        'Dates.
        If Not _cfg.IsInitialised Then
          If _cfg.SpawnParameters.HasSpawnCallValue Then
            .FromDateFilterDatePicker.Value = _cfg.SpawnParameters.FromDate
          End If
        End If

        If Not _cfg.IsInitialised Then
          If _cfg.SpawnParameters.HasSpawnCallValue Then
            .ToDateFilterDatePicker.Value = _cfg.SpawnParameters.ToDate
          End If
        End If

        '/*************************************************************************************************************
        'Get the MachineID filter data from the APS system, pass the data into the combobox and refresh the binding.
        'Pass in false here because we only want the enabled records in the list.
        If .ClientID.HasValue And .MachineRangeIDFilterComboBox.SelectedValue.HasValue Then
          FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID,
                                                                                        False,
                                                                                        Nothing,
                                                                                        .MachineRangeIDFilterComboBox.SelectedValue)

          If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then
            Throw New Structures.ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM)
          End If
          .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, DAL.Silos.Machine_SimpleList.Fields.MACHINEID, DAL.Silos.Machine_SimpleList.Fields.MACHINEFULLNAME)
          If Not _cfg.IsInitialised Then
            If _cfg.SpawnParameters.HasSpawnCallValue Then
              .MachineIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.MachineID
            End If
          End If

          .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Else
          .MachineIDFilterComboBox.SelectedValue = Nothing
          .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        End If

        '/**********************************************************************
        'Populate the client id field display value
        ClientIDFilterSelector_SetDisplayValue()


        Finally
          WFSV.IsSuppressEvents = False
        End Try

        ' Runs after events are resumed. Filters_IsValid also sets the validation label through
        ' Filters_IsSelected.
        If _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        End If

      End With


    End Sub

    ''' <summary>
    ''' Method for checking whether the filters on the filterpanel are valid
    ''' </summary>
    ''' <returns></returns>
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields
        ' When a date is empty the comparison gives Nothing, which If treats as False, so an empty
        ' date passes these range checks.
        If .FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue Then : Return False : End If
        If .FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue Then : Return False : End If
        If .ToDateFilterDatePicker.Value < .ToDateFilterDatePicker.MinValue Then : Return False : End If
        If .ToDateFilterDatePicker.Value > .ToDateFilterDatePicker.MaxValue Then : Return False : End If
        ' A valid filter set needs both dates in range and at least one filter chosen.
        If Not Filters_IsSelected() Then Return False

        Return True
      End With

    End Function

    Public Function Filters_IsSelected() As Boolean
      With _cfg.Fields
        ' Cleared first so an old message goes away once any filter has a value.
        .Filter_ValidationLabel.Caption = ""

        If .ClientID.HasValue Then
          Return True
        End If
        If .MachineRangeIDFilterComboBox.SelectedValue.HasValue Then
          Return True
        End If
        If .MachineIDFilterComboBox.SelectedValue.HasValue Then
          Return True
        End If
        If .FromDateFilterDatePicker.Value.HasValue Then
          Return True
        End If
        If .ToDateFilterDatePicker.Value.HasValue Then
          Return True
        End If
        ' Only Nothing counts as no search text, so an empty string counts as a filter.
        If .DBSearchTextFilterTextBox.Value IsNot Nothing Then
          Return True
        End If

        .Filter_ValidationLabel.Caption = "Please select at least one filter"

        Return False

      End With

    End Function

    Public Sub ClientIDFilterSelector_SetDisplayValue()
      With _cfg.Fields
        If .ClientID.HasValue Then
          ' The client name is looked up from the ID. When no row comes back, the display is
          ' cleared.
          Dim clientResult = APSV.DataLayer.Client_Search.Get(Nothing, .ClientID)
          If Not clientResult.Success Then Throw New Structures.ScreenDataException(clientResult)
          Dim dt As DataTable = clientResult.Data
          If GeneralHelpers.IsNotEmpty(dt) Then
            .ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
          Else
            .ClientIDFilterSelector.Value = Nothing
          End If
        Else
          .ClientIDFilterSelector.Value = Nothing
        End If
      End With

    End Sub

#End Region

  End Class

End Namespace
