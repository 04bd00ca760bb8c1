Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Diagnostics
Imports MIRELIA.Common.DAL

Namespace Region.List

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        Public Property IsDirty As Boolean = False

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration
        End Sub

        ''' <summary>
        ''' Refreshes the grid from the database.
        ''' </summary>
        Public Sub Refresh_Grid()
            Dim screenFields = _cfg.Fields

            'No defined sprocsGrid_Load or Custom_MainQuery, do not specify query or parms to populate grid.
            Grid_DATA.CacheItem = APSV.DataLayer.Region.Get(False)

            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
            End If

            'The below lines prevent new records to be added to the grid
            '  when save is clicked. Only applicable when the grid is 
            '  populated by a non-CRUD sproc.
            'Set Is_Insertable=False will allow for the removal of the
            '  new record row at the bottom of the grid.
            screenFields.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            Dim data = Grid_DATA.CacheItem.Data

            ' the following fields are required for all grids
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
            data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

            'Handle Error Data
            If screenFields.Grid.ErrorData IsNot Nothing Then
                Dim keysNotFound As New System.Collections.Generic.List(Of String)
                For Each row As DataRow In screenFields.Grid.ErrorData.Rows
                    Dim recNo = row.Field(Of Nullable(Of Int32))(Fields.Grid_Columns.RegionID.ColumnName)
                    If recNo Is Nothing Then
                        'Add errored insert record to the current grid.
                        Dim newRow = data.NewRow()
                        newRow.ItemArray = row.ItemArray
                        ' An errored insert has no RegionID yet, so it cannot be matched
                        ' to a reloaded row. It is re-added at the top of the grid so the user
                        ' sees it first.
                        data.Rows.InsertAt(newRow, 0)
                    Else
                        ' A failed update or delete is matched to the reloaded row by key. If the
                        ' key has vanished, the row goes to keysNotFound instead of the grid.
                        Dim keyQuery = From corupdRow In data.Rows.Cast(Of Object)()
                                       Let er = CType(corupdRow, DataRow)
                                       Where er.Field(Of Nullable(Of Int32))(Fields.Grid_Columns.RegionID.ColumnName) = recNo
                                       Select er
                        If keyQuery.Any() Then
                            'Update the existing row with the errored data.
                            data.Rows(data.Rows.IndexOf(keyQuery(0))).ItemArray = row.ItemArray
                        Else
                            Dim errorText As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                            keysNotFound.Add($"{Fields.Grid_Columns.RegionID.ColumnName}: {recNo}{vbNewLine}{If(errorText?.Contains("*"), errorText.Substring(errorText.IndexOf("*")) + vbNewLine, "")}")
                        End If
                    End If
                Next

                If keysNotFound.Count > 0 Then
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, keysNotFound.ToArray())}", False)
                End If

                'Data error column visibility
                If screenFields.Grid.ErrorData.Rows.Count > keysNotFound.Count() Then
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                End If

                ' While failed rows are pending, new inserts are blocked and the grid is marked
                ' dirty, so the next save resubmits them.
                screenFields.Grid.IsInsertable = False
                screenFields.Grid.IsDirty = True
            Else
                Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                screenFields.Grid.IsInsertable = True
                screenFields.Grid.IsDirty = False
            End If
            ' ErrorData is used only once. Grid_Save rebuilds it from this save's failures only.
            screenFields.Grid.ErrorData = Nothing

            screenFields.Grid.RefreshGrid(data, Nothing)

            screenFields.Grid.ControlPermissions.ApplyPermissionType()
        End Sub

        ''' <summary>
        ''' Saves a grid row (what save action is done in the DAL).
        ''' </summary>
        ''' <returns>True on success, False on error</returns>
        Public Function Grid_Save() As Boolean
            Try
                Dim screenFields = _cfg.Fields

                If screenFields.Grid.IsDirty Then
                    ' Counts are reset so that IsSuccess reflects this save pass alone.
                    screenFields.Grid.ResetCounts()

                    ' Deletes run first. Rows flagged as deleted are left out of the save loop
                    ' below, so a removed row is never saved too.
                    For Each deletedRow In (From dr In screenFields.Grid.Data Where dr.Field(Of Nullable(Of Boolean))(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName).GetValueOrDefault() Select dr)
                        Dim result = APSV.DataLayer.Region.Delete(deletedRow.Field(Of Nullable(Of Int32))(DAL.Silos.Region.Fields.REGIONID))
                        If Not result.Success Then
                            ' Only non-validation failures are logged. Validation messages reach
                            ' the user through the row's error text.
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            deletedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            ' ErrorData is created on the first failure with the grid's schema. It
                            ' stays Nothing when every row succeeds, which sends Refresh_Grid down
                            ' the clean path.
                            If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone
                            screenFields.Grid.ErrorData.ImportRow(deletedRow)
                            screenFields.Grid.ErrorCount += 1
                        Else
                            screenFields.Grid.SuccessCount += 1
                        End If
                    Next
                    For Each changedRow In (From cr In screenFields.Grid.Data Where cr.Field(Of Nullable(Of Boolean))(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) AndAlso (Not cr.Field(Of Nullable(Of Boolean))(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName)) Select cr)
                        ' A new row has no RegionID. The DAL decides whether this is an
                        ' insert or an update.
                        Dim result = APSV.DataLayer.Region.Save(changedRow.Field(Of Nullable(Of Int32))(DAL.Silos.Region.Fields.REGIONID),
                                  changedRow.Field(Of String)(DAL.Silos.Region.Fields.REGIONNAME),
                                  changedRow.Field(Of Nullable(Of Boolean))(DAL.Silos.Region.Fields.ISACTIVE).GetValueOrDefault()
                            )
                        If Not result.Success Then
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            changedRow.SetField(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                            If screenFields.Grid.ErrorData Is Nothing Then screenFields.Grid.ErrorData = screenFields.Grid.Data.Clone
                            screenFields.Grid.ErrorData.ImportRow(changedRow)
                            screenFields.Grid.ErrorCount += 1
                        Else
                            screenFields.Grid.SuccessCount += 1
                        End If
                    Next
                End If

                Return screenFields.Grid.IsSuccess

            Finally
            End Try
        End Function

    End Class

End Namespace
