' Loads machine model rows into an editable grid, fills the filter panel, and writes grid edits
' back through the data layer. Grid_Save first deletes rows flagged as deleted, then saves changed
' rows that are not deleted, and copies each failed row into Grid.ErrorData. The next Refresh_Grid
' re-reads the data with the current filter values and merges those error rows back in before
' clearing ErrorData. RefreshMainFilters loads the range combo with events suppressed and sets
' first-time defaults. The Grid_DATA and FILTER_PANEL_DATA caches keep the last fetched results.
Imports System.Data
Imports System.Linq

Imports MIRELIA.Common
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.DataAccessComponents.DynamicProcResult
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security

Namespace MachineModel.List
Public Class DataBinder
    ''' <summary>
    ''' Supplies the screen fields, the initialisation flag, the spawn parameters and the DataBinder
    ''' instance used by the filter check.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
        _cfg = configuration
    End Sub

#Region "Main_BO, Grid_BO"

    ''' <summary>
    ''' Rebuilds the grid from the data layer and restores any rows that failed in the last save, so
    ''' the user can see and correct them.
    ''' </summary>
    Public Sub Refresh_Grid()
        With _cfg.Fields
            RefreshGridCombos_Grid()

            RefreshGridCombos_Grid()
            ' The search text, the active checkbox and the selected range from the filter panel
            ' drive the query.
            Grid_DATA.CacheItem = APSV.DataLayer.MachineModel.Get(.DBSearchTextFilterTextBox.Value, .IsActiveFilterCheckBox.IsChecked, , .MachineRangeIDFilterComboBox.SelectedValue)
            ' A failed fetch throws before the grid is touched, so the grid keeps its previous
            ' contents.
            If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem)

            .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

            Dim refreshData = Grid_DATA.CacheItem.Data

            ' Adds the grid's state columns to the fetched table; their defaults make every
            ' fetched row valid, not deleted, unchanged and without errors.
            With refreshData.Columns
                .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
            End With

            ' ------------- If there are any row errors from save, insert these rows at the top of the grid ------------ '
            If .Grid.ErrorData IsNot Nothing Then
                Dim rowsNoLongerExists As List(Of String) = New List(Of String)
                For Each errorRow As DataRow In .Grid.ErrorData.Rows
                    ' A null key means the row was new when its save failed.
                    Dim grid_PKEY As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.MachineModelID.ColumnName)

                    If grid_PKEY IsNot Nothing Then
                        ' Finds the fetched row with the same MachineModelID as the failed row.
                        Dim gridRow = From row As DataRow In refreshData.Rows
                                      Where row.Field(Of Integer?)(Fields.Grid_Columns.MachineModelID.ColumnName) = grid_PKEY
                                      Select row

                        ' If row no longer eixsts, add a message ...
                        If Not gridRow.Any Then
                            ' For example, key 7 with error text "Failed *Name in use" gives
                            ' "MachineModelID: 7", a line break, then "*Name in use". Text without
                            ' "*", or no text at all, adds only the key.
                            Dim tmp = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            rowsNoLongerExists.Add(String.Format("{0}: {1}{2}{3}", Fields.Grid_Columns.MachineModelID.ColumnName, grid_PKEY,
                                                                                    vbCrLf, If(tmp?.Contains("*"), tmp.Substring(tmp.IndexOf("*")) & vbCrLf, "")))
                        Else
                            '... otherwise alter the row
                            refreshData.Rows(refreshData.Rows.IndexOf(gridRow(0))).ItemArray = errorRow.ItemArray
                        End If
                    Else
                        ' For new rows
                        Dim newRow = refreshData.NewRow()
                        ' Each new error row goes to index 0, so several new rows end up in
                        ' reverse order at the top.
                        newRow.ItemArray = errorRow.ItemArray
                        refreshData.Rows.InsertAt(newRow, 0)
                    End If
                Next

                ' If rows with errors no longer exist, show a message
                If rowsNoLongerExists.Count > 0 Then
                    MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}" &
                                                            "Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, rowsNoLongerExists.ToArray)), False)
                End If
                ' The error button stays usable (read-only) only if at least one error row could
                ' be shown.
                If .Grid.ErrorData.Rows.Count > rowsNoLongerExists.Count Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                Else : Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                End If

                ' The grid is left dirty and blocks inserts, so the restored error rows are sent
                ' again on the next save.
                .Grid.IsInsertable = False
                .Grid.IsDirty = True
            Else
                ' With no pending errors, the grid opens clean and accepts inserts.
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                .Grid.IsInsertable = True
                .Grid.IsDirty = False
            End If
            ' Cleared so the same errors are merged only once.
            .Grid.ErrorData = Nothing
            ' -------------------------------------------------------------------------------------------------------- '
            .Grid.RefreshGrid(refreshData)

            ' Applied after the refresh so the runtime permission set above takes effect.
            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    ''' <summary>
    ''' Loads the machine range list for the grid's range combo column and throws if the fetch
    ''' fails.
    ''' </summary>
    Private Sub RefreshGridCombos_Grid()
        With _cfg.Fields
            Grid_DATA.MachineRangeID_CACHEITEM = APSV.DataLayer.MachineRange.Get()
            If Not Grid_DATA.MachineRangeID_CACHEITEM.Success Then Throw New ScreenDataException(Grid_DATA.MachineRangeID_CACHEITEM)
            .Grid.SetComboData(Fields.Grid_Columns.MachineRangeID, Grid_DATA.MachineRangeID_CACHEITEM?.Data)
        End With
    End Sub
#End Region

#Region "Main_BO, Filters_BO"

    ''' <summary>
    ''' Fills the filter controls. Defaults are set only before the screen is initialised, so later
    ''' calls keep the user's choices.
    ''' </summary>
    Public Sub RefreshMainFilters()
        With _cfg.Fields
            ' Events are suppressed so that setting filter values does not fire change handlers.
            ' The Finally block turns them back on even when the fetch throws.
            WFSV.IsSuppressEvents = True
            Try

            If Not _cfg.IsInitialised Then
                .MachineRangeIDFilterComboBox.SelectedValue = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing
                .IsActiveFilterCheckBox.IsChecked = False
            End If

            FILTER_PANEL_DATA.MachineRangeID_CACHEITEM = APSV.DataLayer.MachineRange.Get()
            If Not FILTER_PANEL_DATA.MachineRangeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.MachineRangeID_CACHEITEM)
            .MachineRangeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineRangeID_CACHEITEM.Data, DAL.Silos.MachineRange.Fields.MACHINERANGEID, DAL.Silos.MachineRange.Fields.MACHINERANGENAME)

            ' On first load the active filter is ticked, unless the screen was opened with a spawn
            ' call value.
            If Not _cfg.IsInitialised Then
                If Not _cfg.SpawnParameters.HasSpawnCallValue Then
                    .IsActiveFilterCheckBox.IsChecked = True
                End If
            End If

            Finally
                WFSV.IsSuppressEvents = False
            End Try

            ' Enables or disables the filter button according to Filters_IsValid, which as written
            ' always returns True.
            If _cfg.DataBinder.Filters_IsValid Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
        End With
    End Sub

    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields
            Return True
        End With
    End Function
#End Region

    ''' <summary>
    ''' Sends deletes, then inserts and updates, for a dirty grid. Failures go to Grid.ErrorData for
    ''' Refresh_Grid to show, and the result is Grid.IsSuccess.
    ''' </summary>
    Public Function Grid_Save() As Boolean
        Try
            With _cfg.Fields
                ' A grid that is not dirty sends nothing and goes straight to the IsSuccess
                ' result.
                If .Grid.IsDirty Then

                    ' Clears the success and error counts so they reflect only this save.
                    .Grid.ResetCounts()

                    ' --------------------------------------------- Grid Delete --------------------------------------------- '
                    For Each deletedRow In (From row In .Grid.Data
                                            Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault
                                            Select row)

                        ' A null ISDELETED counts as not deleted. Each flagged row is deleted by
                        ' its MachineModelID.
                        Dim p = APSV.DataLayer.MachineModel.Delete(deletedRow.Field(Of Integer?)(DAL.Silos.MachineModel.Fields.MACHINEMODELID))

                        If Not p.Success Then
                            ' Only failures that are not validation errors are logged. Validation
                            ' messages are just shown on the row.
                            If p.IsNotValidation Then MainForm.LogScreenProcResultError(p)
                            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, p.UserErrorMessage())
                            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            ' The first failure creates ErrorData with the grid's schema, so rows
                            ' imported later line up column for column.
                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(deletedRow)

                            .Grid.ErrorCount += 1
                        Else : .Grid.SuccessCount += 1
                        End If
                    Next
                    ' ------------------------------------------------------------------------------------------------------- '

                    ' ---------------------------------------- Grid Insert / Save ---------------------------------------- '
                    For Each changedRow In (From row In .Grid.Data
                                            Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso Not row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)
                                            Select row)

                        ' A null ISACTIVE is saved as False. A null MachineModelID is passed for
                        ' new rows.
                        Dim p = APSV.DataLayer.MachineModel.Save(changedRow.Field(Of Boolean?)(DAL.Silos.MachineModel.Fields.ISACTIVE).GetValueOrDefault, changedRow.Field(Of Integer?)(DAL.Silos.MachineModel.Fields.MACHINEMODELID),
                                                                 changedRow.Field(Of String)(DAL.Silos.MachineModel.Fields.MACHINEMODELNUMBER),
                                                                 changedRow.Field(Of Integer?)(DAL.Silos.MachineModel.Fields.MACHINERANGEID))

                        If Not p.Success Then
                            If p.IsNotValidation Then MainForm.LogScreenProcResultError(p)
                            ' Marks the row with the message and error flag, as in the delete
                            ' pass, before copying it into ErrorData.
                            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, p.UserErrorMessage())
                            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                            .Grid.ErrorData.ImportRow(changedRow)

                            .Grid.ErrorCount += 1
                        Else : .Grid.SuccessCount += 1
                        End If
                    Next
                    ' ---------------------------------------------------------------------------------------------------- '
                End If
                ' Returns the outcome of the counts collected above, or the grid's existing state
                ' when nothing was sent.
                Return .Grid.IsSuccess
            End With
        Finally
        End Try
    End Function

End Class
End Namespace
