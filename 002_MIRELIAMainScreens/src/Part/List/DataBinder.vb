Option Explicit On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports CloudStreet.WinForms.Helpers

Namespace Part.List

  ''' <summary>
  ''' Loads the filter lists and the grid rows for the parts list into the shared cache items and
  ''' the Fields controls.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub
    ''' <summary>
    ''' When True, the next Refresh reloads the filter lists.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub Refresh_Grid()
      With _cfg.Fields

        Dim orderTypeId As Integer? = .OrderTypeIDFilterComboBox.SelectedValue
        Dim machineRangeID As Integer? = .MachineRangeIDFilterComboBox.SelectedValue

        ' IsChecked must hold a value here, since .Value is read directly.
        Grid_DATA.CacheItem = APSV.DataLayer.Part_List.Get(.DBSearchTextFilterTextBox.Value, .ClientID, machineRangeID, orderTypeId, .IsActiveFilterCheckBox.IsChecked.Value)

        If Grid_DATA.CacheItem.Success = False Then
          ' A failed load is raised as a ScreenDataException, which Configuration turns into an
          ' abort.
          Throw New ScreenDataException(Grid_DATA.CacheItem)
        End If

        .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled

        'Add extra columns used by the business logic
        With Grid_DATA.CacheItem.Data.Columns
          ' These defaults mean fetched rows start valid, not deleted, unchanged and without an
          ' error.
          .Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          .Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
        End With

        'Add ErrorFlag, ErrorText attribute values based on ErrorData _originally_ retrieved from a server save atempt of an updated row in this grid (if that datarow doesn't also exist in the main grid datasource, add the row)
        If .Grid.ErrorData IsNot Nothing Then
          Dim rowErrors As New Generic.List(Of String)

          For Each row As Data.DataRow In .Grid.ErrorData.Rows
            ' A PartID means an existing part. A null PartID means a new row that has never been
            ' saved.
            Dim rowId As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.PartID.ColumnName)

            'Update the existing row...
            If rowId IsNot Nothing Then
              Dim rows = From x As Data.DataRow In Grid_DATA.CacheItem.Data.Rows
                         Where x.Field(Of Integer?)(Fields.Grid_Columns.PartID.ColumnName) = rowId
                         Select x
              '... only if present in main grid datasource; otherwise store the error info to display to the user later.
              If rows.Any = False Then
                Dim colErrorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                Dim rowErrorDisplay As String = If(colErrorText?.Contains("*"), colErrorText.Substring(colErrorText.IndexOf("*")) & vbCrLf, "")
                ' For example, PartID 42 with error text "Save failed *Name required" produces
                ' "PartID: 42", a line break, then "*Name required".
                rowErrors.Add(String.Format("{0}: {1}{2}{3}",
                                            Fields.Grid_Columns.PartID.ColumnName,
                                            rowId,
                                            vbCrLf,
                                            rowErrorDisplay))
              Else
                ' The whole row is replaced with the error row's values, so unsaved edits and
                ' error details show over the server values. This relies on ErrorData having the
                ' same columns in the same order.
                Grid_DATA.CacheItem.Data.Rows(Grid_DATA.CacheItem.Data.Rows.IndexOf(rows(0))).ItemArray = row.ItemArray
              End If
            Else
              'Insert the new row...
              Dim newRow = Grid_DATA.CacheItem.Data.NewRow()
              newRow.ItemArray = row.ItemArray
              ' Unsaved new rows are placed at the top of the grid.
              Grid_DATA.CacheItem.Data.Rows.InsertAt(newRow, 0)
            End If
          Next

          'Display any existing rows that could not be saved properly that no longer exist (due to amendments/deletions from other users etc.)
          If rowErrors.Count > 0 Then
            MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, rowErrors.ToArray)}")
          End If

          'Thanks to numerous possible scenarios (see above), make sure the user can still see the error summary button should only one row now remain displayed in the grid (because in this instance, all displayed rows in the grid will be in error)...
          If .Grid.ErrorData.Rows.Count > rowErrors.Count Then
            ' The button column stays visible when at least one error row was placed in the grid.
            ' For example, 3 error rows with 1 missing leaves 2 shown.
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
          Else
            'Otherwise, when a user saves a record, then reloads the grid (when the displayed datarow(s) are successfully saved to the server, no warning message box should be displayed as whilst the user will see no rows in error, the grid_errorData is still assigned data after initial server save attempts)
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
          End If

          ' The grid is marked dirty whenever error rows were merged, even if none of them could
          ' be placed.
          .Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
          .Grid.IsDirty = False
        End If

        ' Cleared after merging so a later refresh does not merge the same errors again.
        .Grid.ErrorData = Nothing

        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)

        .Grid.ControlPermissions.ApplyPermissionType()

      End With
    End Sub
    Public Sub RefreshMainFilters()
      With _cfg.Fields

        ' Events are suppressed while combos and values are set, so the change handlers don't
        ' fire.
        WFSV.IsSuppressEvents = True
        Try

        ' Filter values are reset only on first load. Later reloads keep the user's choices.
        If _cfg.IsInitialised = False Then
          .OrderTypeIDFilterComboBox.SelectedValue = Nothing
          .ClientID = Nothing
          .MachineRangeIDFilterComboBox.SelectedValue = Nothing
          .DBSearchTextFilterTextBox.Value = Nothing 'Default value is set manually due to a bug in the OnLoadup being called and killing the default click event.
          .IsActiveFilterCheckBox.IsChecked = False
        End If

        '-- Order Type (Combo)
        FILTER_PANEL_DATA.OrderTypeID_CACHEITEM = APSV.DataLayer.OrderType.Get(True)

        If FILTER_PANEL_DATA.OrderTypeID_CACHEITEM.Success = False Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.OrderTypeID_CACHEITEM)
        End If

        ' The combo lists are rebuilt from fresh data on every call.
        .OrderTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.OrderTypeID_CACHEITEM.Data, OrderType.Fields.ORDERTYPEID, OrderType.Fields.ORDERTYPENAME)

        '-- Machine Range (Combo)
        FILTER_PANEL_DATA.MachineRangeID_CACHEITEM = APSV.DataLayer.MachineRange.Get

        If FILTER_PANEL_DATA.MachineRangeID_CACHEITEM.Success = False Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.MachineRangeID_CACHEITEM)
        End If

        .MachineRangeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineRangeID_CACHEITEM.Data, Common.DAL.Silos.MachineRange.Fields.MACHINERANGEID, Common.DAL.Silos.MachineRange.Fields.MACHINERANGENAME)

        If _cfg.IsInitialised = False Then
          ' On first load the active filter defaults to checked, unless the screen was opened with
          ' a spawn call value. In that case it stays unchecked.
          If _cfg.SpawnParameters.HasSpawnCallValue = False Then
            .IsActiveFilterCheckBox.IsChecked = True
          End If
        End If

        ClientIDFilterSelector_SetDisplayValue()

        Finally
          WFSV.IsSuppressEvents = False
        End Try

        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          ' The filter button is hidden while the filters are invalid.
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
      End With
    End Sub
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields

        Dim isValid As Boolean = True


        Return isValid

      End With
    End Function
    Public Sub ClientIDFilterSelector_SetDisplayValue()
      With _cfg.Fields
        If .ClientID.HasValue Then
          Dim clientResult As CacheItem = APSV.DataLayer.Client_Search.Get(, .ClientID)
          If clientResult.Success = False Then Throw New ScreenDataException(clientResult)
          Dim dt As Data.DataTable = clientResult.Data
          ' The client name is looked up by ID for display. If no row is found, the selector is
          ' left empty.
          If IsNotEmpty(dt) Then
            .ClientIDFilterSelector.Value = dt.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString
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
