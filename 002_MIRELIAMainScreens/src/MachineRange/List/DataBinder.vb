Imports CloudStreet.WinForms.Controls.Grids
Imports MIRELIA.Common.Helpers.APSV

Namespace MachineRange.List

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False

        Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()
            With _cfg.Fields

                'assign the data to the grid's cache, we can retrieve it at any time to restore old data
                Grid_DATA.CacheItem = DataLayer.MachineRange.Get()
                ' This throws before any grid setting is changed when the load fails.
                If Not Grid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(Grid_DATA.CacheItem)

                ' This only takes effect at the ApplyPermissionType call at the end.
                .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

                'get the data from the data-load event
                Dim data As DataTable = Grid_DATA.CacheItem.Data

                'add additional columns
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                data.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'if we had any errors, add the row back on so the user can correct then re-save them
                If .Grid.ErrorData IsNot Nothing Then
                    Dim missingRows As New List(Of String)
                    For Each row As DataRow In .Grid.ErrorData.Rows
                        Dim id As Integer? = row.Field(Of Integer?)(Fields.Grid_Columns.MachineRangeID.ColumnName)
                        If id IsNot Nothing Then
                            Dim NewRows = From emp As DataRow In data.Rows
                                          Where emp.Field(Of Integer?)(Fields.Grid_Columns.MachineRangeID.ColumnName) = id
                                          Select emp

                            ' No loaded row has this ID any more, so the error is listed in a
                            ' message instead of being shown on the grid.
                            If Not NewRows.Any Then
                                Dim e As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                missingRows.Add($"{Fields.Grid_Columns.MachineRangeID.ColumnName}: {id}{vbNewLine}{If(e?.Contains("*"), e.Substring(e.IndexOf("*")), "")}{vbNewLine}")
                            Else
                                'update the values to add back to the grid
                                Dim idx As Integer = data.Rows.IndexOf(NewRows(0))
                                ' ItemArray copies by position, so ErrorData must have the same
                                ' columns in the same order as data, including the five added flag
                                ' columns. The failed row's values replace the freshly loaded
                                ' ones, so the user sees their unsaved edits and error text again.
                                data.Rows(idx).ItemArray = row.ItemArray
                            End If
                        Else
                            'add the new row back to the grid
                            Dim newRow As DataRow = data.NewRow
                            newRow.ItemArray = row.ItemArray
                            ' A row with no ID was never stored, so it cannot be matched and is
                            ' put back at the top.
                            data.Rows.InsertAt(newRow, 0)
                        End If
                    Next row

                    If missingRows.Count > 0 Then
                        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user." & $"{vbNewLine}{vbNewLine}Rows affected:{vbNewLine}{vbNewLine}{(String.Join(vbNewLine, missingRows.ToArray))}")
                    End If

                    'display all the errors again
                    If .Grid.ErrorData.Rows.Count > missingRows.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                    Else
                        'else we save again so reset the error button showing errors
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If
                    ' While failed rows are shown again, inserting is off. IsDirty is set so the
                    ' next Grid_Save retries them even if nothing is edited.
                    .Grid.IsInsertable = False
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    .Grid.IsInsertable = True
                    .Grid.IsDirty = False
                End If
                ' The errors are already merged into data, so this is cleared to stop a later
                ' refresh adding them twice and to let the next save build a fresh error table.
                .Grid.ErrorData = Nothing

                'Refresh the grid
                .Grid.RefreshGrid(data)

                'if we are updating the controls in any way, we need to call 'ApplyPermissionType()' at the end.
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub


        Public Function Grid_Save() As Boolean
            Try
                With _cfg.Fields
                    ' When the grid is not dirty, nothing is saved and the counts are not reset,
                    ' so IsSuccess reflects the earlier state.
                    If .Grid.IsDirty Then

                        'reset the counts
                        .Grid.ResetCounts()

                        'loop all deleted rows first
                        For Each deletedRow As DataRow In (From dr As DataRow In .Grid.Data Where dr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) = True Select dr)

                            ' Deletions run before saves. Rows flagged both deleted and changed
                            ' are skipped by the save loop, so they are only deleted.
                            Dim result = DataLayer.MachineRange.Delete(deletedRow.Field(Of Integer?)(Common.DAL.Silos.MachineRange.Fields.MACHINERANGEID))

                            If Not result.Success Then
                                ' Validation failures are not logged; they only show as the row's
                                ' error text.
                                If result.IsNotValidation Then
                                    MainForm.LogScreenProcResultError(result)
                                End If
                                'assign the grid-row-error column the text from the proc-result message
                                deletedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
                                ' The error text and flag must be set before ImportRow so the
                                ' copied row carries them into ErrorData.
                                deletedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                                'add this 'errored' row to the 'error table'
                                If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                                .Grid.ErrorData.ImportRow(deletedRow)

                                'increment the error count
                                .Grid.ErrorCount += 1
                            Else
                                'increment the success count
                                .Grid.SuccessCount += 1
                            End If
                        Next deletedRow

                        'loop through all the cells and save them one at a time
                        'note that the ORDER can be important when saving multiple grid rows/records
                        For Each changedRow As DataRow In (From cr As DataRow In .Grid.Data Where cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName) = True AndAlso cr.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName) <> True Select cr)

                            ' The Active? column offers no choice, so a new row's null IsActive is saved as True (active,
                            ' as the table's default), which the machine models' range combo needs.
                            Dim result = DataLayer.MachineRange.Save(changedRow.Field(Of Boolean?)(Common.DAL.Silos.MachineRange.Fields.ISACTIVE).GetValueOrDefault(True), changedRow.Field(Of Integer?)(Common.DAL.Silos.MachineRange.Fields.MACHINERANGEID), changedRow.Field(Of String)(Common.DAL.Silos.MachineRange.Fields.MACHINERANGENAME))

                            If Not result.Success Then
                                If result.IsNotValidation Then
                                    MainForm.LogScreenProcResultError(result)
                                End If
                                'assign the grid-row-error column the text from the proc-result message
                                changedRow.SetField(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage())
                                changedRow.SetField(Of Boolean)(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                                'add this 'errored' row to the 'error table'
                                If .Grid.ErrorData Is Nothing Then .Grid.ErrorData = .Grid.Data.Clone
                                .Grid.ErrorData.ImportRow(changedRow)

                                'increment the error count
                                .Grid.ErrorCount += 1
                            Else
                                'increment the success count
                                .Grid.SuccessCount += 1
                            End If
                        Next changedRow

                        'DO NOT REFRESH GRIDS BECAUSE USER CAN CLICK "Save" BUTTON MULTIPLE TIMES !!!

                    End If

                    'set the grid's save flag
                    Return .Grid.IsSuccess

                End With
            Finally
            End Try
        End Function

    End Class

End Namespace
