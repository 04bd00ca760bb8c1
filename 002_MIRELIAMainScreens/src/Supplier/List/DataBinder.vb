' Loads the supplier list into the grid and fills the filter panel, keeping fetched data in the
' Grid_DATA and Filter_Panel_DATA modules. Refresh_Grid queries suppliers by search text and
' region, adds status columns, then merges the rows held in Grid.ErrorData back in before binding,
' so rows from an earlier failed action keep their error state. RefreshMainFilters resets the
' filters on first load, rebinds the region list with events suppressed, then sets the Filter
' button's permission from Filters_IsValid.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers

Namespace Supplier.List
  Public Class DataBinder

    Public Property IsDirty As Boolean = False


    Private ReadOnly _cfg As Configuration


    Public Sub New(configuration As Configuration)

      _cfg = configuration

    End Sub

    Public Sub Refresh_Grid()

      With _cfg.Fields

        ' Arguments are passed in this order: search text, region (every supplier, not the maker alone).
        Grid_DATA.CacheItem = APSV.DataLayer.Supplier_List.Get(.DBSearchTextFilterTextBox.Value, .MainRegionIDFilterComboBox.SelectedValue)


        'VALIDATION CHECK
        If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)

        ' Set before binding but only applied by ApplyPermissionType at the end of this method.
        .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        Dim gridTable = Grid_DATA.CacheItem.Data

        ' Status columns are appended after the fetch, so copying error rows by ItemArray below
        ' needs the same column order in both tables; the defaults mark fresh rows valid, not
        ' deleted, unchanged and error-free.
        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
        gridTable.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})


        ' When error rows are present they are merged and the grid is flagged dirty; otherwise the
        ' error button column is disabled.
        If Not .Grid.ErrorData Is Nothing Then
          Dim failedCheckSupplierIDList As New List(Of String)
          For Each errorRow As DataRow In .Grid.ErrorData.Rows
            Dim CheckSupplierID As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.SupplierID.ColumnName)
            ' A row without a SupplierID is placed at the top. Each one goes to index 0, so error
            ' rows A then B end up as B, A.
            If CheckSupplierID Is Nothing Then
              Dim insertRow As DataRow = gridTable.NewRow
              insertRow.ItemArray = errorRow.ItemArray
              gridTable.Rows.InsertAt(insertRow, 0)
              Continue For
            End If
            ' A row with an ID overwrites the first fresh row that has the same SupplierID. This
            ' relies on both tables having the same column layout.
            Dim matchingRows = From row As DataRow In gridTable.Rows Where row.Field(Of Integer?)(Fields.Grid_Columns.SupplierID.ColumnName) = CheckSupplierID Select row
            If Not matchingRows.Any Then
              Dim ErrorText As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
              ' Lists the unmatched ID plus any error text from its first asterisk on, e.g. "Save
              ' failed *Name required" adds "*Name required"; a null text makes the If test
              ' Nothing, which counts as False, so only the ID line is added.
              failedCheckSupplierIDList.Add($"{Fields.Grid_Columns.SupplierID.ColumnName}: {CheckSupplierID}{vbNewLine}{If(ErrorText?.Contains("*"), ErrorText.Substring(ErrorText.IndexOf("*")) & vbNewLine, "")}")
            Else
              gridTable.Rows(gridTable.Rows.IndexOf(matchingRows(0))).ItemArray = errorRow.ItemArray
            End If
          Next errorRow
          If failedCheckSupplierIDList.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, failedCheckSupplierIDList.ToArray())}", False)
          ' Rows without an ID and matched rows both count as shown, so the error column stays
          ' read-only unless every error row failed to match; e.g. 3 error rows with 1 unmatched
          ' gives 3 > 1, so ReadOnly.
          If .Grid.ErrorData.Rows.Count > failedCheckSupplierIDList.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
          Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          End If
          .Grid.IsDirty = True
        Else
          Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
          .Grid.IsDirty = False
        End If

        ' Cleared after merging so the same errors are not merged again on the next refresh.
        .Grid.ErrorData = Nothing

        .Grid.RefreshGrid(gridTable, Nothing)

        .Grid.ControlPermissions.ApplyPermissionType()

      End With

    End Sub


    Public Sub RefreshMainFilters()

      With _cfg.Fields

        ' Suppression keeps the filter controls' change handlers from firing while values and the
        ' region list are reset; Finally restores events even if the region fetch throws.
        WFSV.IsSuppressEvents = True
        Try

        ' Resetting only before initialisation keeps the user's filter choices across later
        ' refreshes.
        If Not _cfg.IsInitialised Then

          .MainRegionIDFilterComboBox.SelectedValue = Nothing

          .DBSearchTextFilterTextBox.Value = Nothing

        End If

        Filter_Panel_DATA.MainRegionID_CACHEITEM = APSV.DataLayer.Region.Get(False)
        'VALIDATION CHECK
        If Not Filter_Panel_DATA.MainRegionID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(Filter_Panel_DATA.MainRegionID_CACHEITEM, False, False)
        .MainRegionIDFilterComboBox.Initialize(Filter_Panel_DATA.MainRegionID_CACHEITEM.Data, Common.DAL.Silos.Region.Fields.REGIONID, Common.DAL.Silos.Region.Fields.REGIONNAME)

        Finally
          WFSV.IsSuppressEvents = False
        End Try

        ' Filters_IsValid returns True in every case, so this takes the Enabled branch.
        If Not _cfg.DataBinder.Filters_IsValid() Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End If


      End With

    End Sub


    Public Function Filters_IsValid() As Boolean

      With _cfg.Fields

        'VALIDATION CHECK

      End With

      Return True

    End Function


  End Class

End Namespace
