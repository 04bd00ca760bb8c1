' Loads and prepares the data behind a timesheet list screen, working entirely through the shared
' configuration's Fields. Refresh_Grid queries timesheets using the current filter values and adds
' status columns to the result. It then lays back any pending error rows and hands the table to
' the grid. RefreshMainFilters resets or seeds those filter values, fills the engineer and machine
' dropdowns and shows the client name. It then enables the filter button only when Filters_IsValid
' passes. Grid_DATA and FILTER_PANEL_DATA keep the latest fetched results.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Main.Screens.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings

Namespace Timesheet.List

Public Class DataBinder
    ' Core variables
    Private ReadOnly _cfg As Configuration

    ' Public variables
    Public Property IsDirty As Boolean = False

    ' Initialisation
    Public Sub New(configuration As Configuration)
        MyBase.New()

        ' Every method reads and writes screen state through this configuration, so this instance
        ' holds no filter or grid data of its own.
        _cfg = configuration
    End Sub

#Region " Refresh Data "

    Public Sub Refresh_Grid()
        ' The query uses whatever filter values RefreshMainFilters or the user left on the fields,
        ' so a failed fetch throws before the grid or its permissions are touched.
        With _cfg.Fields
            ' Obtain grid DataTable
            Grid_DATA.CacheItem = APSV.DataLayer.TimesheetList.Get(.FromDateFilterDatePicker.Value, .ToDateFilterDatePicker.Value, .ClientID, .EngineerUIDFilterComboBox.SelectedValue, .JobNumberFilterTextBox.Value, .MachineIDFilterComboBox.SelectedValue)

            If Not Grid_DATA.CacheItem.Success Then
                Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
            End If

            ' The grid is switched to Enabled here, and the change only takes effect when
            ' ApplyPermissionType runs after the grid has been refreshed.
            .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            With Grid_DATA.CacheItem.Data
                ' These status columns are appended after the fetched columns, and their defaults
                ' make every fetched row valid, not deleted, unchanged and error-free. Error rows
                ' are copied by ItemArray, so their column order must match this layout.
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                .Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                ' ErrorData holds rows carrying errors from an earlier attempt; they are laid over
                ' the fresh data so the user still sees them.
                If _cfg.Fields.Grid.ErrorData IsNot Nothing Then
                    Dim orphanedRowsInErrorData As New List(Of String)
                    For Each errRow As DataRow In _cfg.Fields.Grid.ErrorData.Rows

                        ' A null key marks a row that was never saved, which is handled by the
                        ' Else branch below.
                        Dim PrimaryKeyValue = errRow.Field(Of Integer?)(Fields.Grid_Columns.TimesheetID.ColumnName)


                        If PrimaryKeyValue IsNot Nothing Then
                            ' Attempt to locate row
                            Dim rows = From row As DataRow In .Rows
                                       Where row.Field(Of Integer?)(Fields.Grid_Columns.TimesheetID.ColumnName) = PrimaryKeyValue
                                       Select row

                            ' A keyed error row with no fetched match cannot be shown. Its key,
                            ' plus the error text from the first "*" onward, is kept for the
                            ' message. For example, key 42 with text "Bad hours *Job closed" gives
                            ' "TimesheetID: 42" and "*Job closed"; text without "*" or Nothing
                            ' adds only the key line.
                            If Not rows.Any Then
                                Dim error_text = errRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                orphanedRowsInErrorData.Add($"{Fields.Grid_Columns.TimesheetID.ColumnName}: {PrimaryKeyValue}{vbCrLf}{If(error_text?.Contains("*"), error_text.Substring(error_text.IndexOf("*")) & vbCrLf, "")}")
                            Else
                                ' The matching row is overwritten in place, so it keeps its
                                ' position in the table.
                                Dim row = DirectCast(rows(0), DataRow)
                                .Rows(.Rows.IndexOf(row)).ItemArray = errRow.ItemArray
                            End If
                        Else
                            ' Unsaved error rows are placed at the top of the grid.
                            Dim row As DataRow = .NewRow()
                            row.ItemArray = errRow.ItemArray
                            .Rows.InsertAt(row, 0)
                        End If
                    Next

                    ' All orphaned rows are reported together in one message rather than one box
                    ' per row.
                    If orphanedRowsInErrorData.Count > 0 Then
                        MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}{String.Join(vbCrLf, orphanedRowsInErrorData.ToArray)}", False)
                    End If

                    ' The error button becomes ReadOnly when at least one error row reached the
                    ' grid, whether keyed or new. For example, 3 error rows with 1 orphan gives
                    ' ReadOnly, while 2 rows with 2 orphans gives Disabled.
                    If _cfg.Fields.Grid.ErrorData.Rows.Count > orphanedRowsInErrorData.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    End If
                    ' The grid is flagged dirty because it now carries rows from ErrorData rather
                    ' than only freshly fetched data.
                    _cfg.Fields.Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
                    _cfg.Fields.Grid.IsDirty = False
                End If

                ' ErrorData is cleared so the next refresh does not merge the same rows again.
                _cfg.Fields.Grid.ErrorData = Nothing
                _cfg.Fields.Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
            End With

            .Grid.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Sub RefreshMainFilters()
        With _cfg.Fields

            ' Events are suppressed while filters are set in code, and the Finally block lifts the
            ' suppression even when a fetch throws.
            WFSV.IsSuppressEvents = True
            Try

            ' Reset filter value pool for each screen since this screen is re-usable
            If Not _cfg.IsInitialised Then
                ' Filters are cleared only before the configuration is initialised, so later
                ' refreshes keep the user's choices.
                .ClientID = Nothing
                .MachineIDFilterComboBox.SelectedValue = Nothing
                .JobNumberFilterTextBox.Value = Nothing
                .EngineerUIDFilterComboBox.SelectedValue = Nothing
                .FromDateFilterDatePicker.Value = Nothing
                .ToDateFilterDatePicker.Value = Nothing
            End If

            ' Set default filter values if spawned from another screen
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then .ClientID = _cfg.SpawnParameters.ClientID()
            ' When the screen is opened from another screen, the client and job number come from
            ' the spawn parameters instead of staying empty.
            If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue() Then .JobNumberFilterTextBox.Value = _cfg.SpawnParameters.JobNumber

            ' Populate Engineer Selector drop down list values
            FILTER_PANEL_DATA.EngineerUID_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(False, True, False)
            ' A failed engineer lookup throws before the dropdown is initialised.
            If Not FILTER_PANEL_DATA.EngineerUID_CACHEITEM.Success Then
                Throw New ScreenDataException(FILTER_PANEL_DATA.EngineerUID_CACHEITEM, False, False)
            End If
            .EngineerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.EngineerUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUserID, DBUser_SimpleList.Fields.DisplayName)

            ' Set default From date if not spawned from another screen
            If Not _cfg.IsInitialised AndAlso Not _cfg.SpawnParameters.HasSpawnCallValue Then
                ' The default From date is seven days before the system date, for example day 10
                ' gives day 3. If SysDate is Nothing the value stays Nothing and Filters_IsValid
                ' then fails.
                .FromDateFilterDatePicker.Value = APSV.SysDate?.AddDays(-7)
            End If

            ' Populate MachineID Selector dropdown
            If .ClientID IsNot Nothing Then
                ' The machine list is filtered by client, so without a client the machine filter
                ' is cleared and made read-only.
                FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, False, Nothing, Nothing)
                If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then
                    Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False, False)
                End If
                .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, Machine_SimpleList.Fields.MachineID, Machine_SimpleList.Fields.MachineFullName)
                If Not _cfg.IsInitialised AndAlso _cfg.SpawnParameters.HasSpawnCallValue Then
                    .MachineIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.MachineID
                End If
                .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .MachineIDFilterComboBox.SelectedValue = Nothing
                .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            End If

            ' This runs inside the suppressed block so that setting the client display value
            ' raises no events.
            ClientIDFilterSelector_SetDisplayValue()
            Finally
                WFSV.IsSuppressEvents = False
            End Try

            ' Validity is checked after suppression ends, and only the filter button's modal
            ' permission depends on it.
            If _cfg.DataBinder.Filters_IsValid() Then
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
                .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If
        End With
    End Sub

#End Region

#Region " Validation "

    ''' <summary>
    ''' A From date is required, while the To date and the job number may be empty. Any value that
    ''' is set must lie within its control's MinValue and MaxValue, so a job number above MaxValue
    ''' returns False.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
        With _cfg.Fields

            If .FromDateFilterDatePicker.Value Is Nothing Then Return False
            If .JobNumberFilterTextBox.Value IsNot Nothing AndAlso .JobNumberFilterTextBox.Value < .JobNumberFilterTextBox.MinValue Then Return False
            If .JobNumberFilterTextBox.Value IsNot Nothing AndAlso .JobNumberFilterTextBox.Value > .JobNumberFilterTextBox.MaxValue Then Return False
            If .FromDateFilterDatePicker.Value IsNot Nothing AndAlso .FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue Then Return False
            If .FromDateFilterDatePicker.Value IsNot Nothing AndAlso .FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue Then Return False
            If .ToDateFilterDatePicker.Value IsNot Nothing AndAlso .ToDateFilterDatePicker.Value < .ToDateFilterDatePicker.MinValue Then Return False
            If .ToDateFilterDatePicker.Value IsNot Nothing AndAlso .ToDateFilterDatePicker.Value > .ToDateFilterDatePicker.MaxValue Then Return False

        End With

        Return True
    End Function

#End Region

#Region " Dropdown Selector Values "

    Public Sub ClientIDFilterSelector_SetDisplayValue()
        With _cfg.Fields
            ' Check if a valid client has been selcted (not null & exists on database) and return display value
            If .ClientID IsNot Nothing Then
                ' The client is looked up by ID, and a failed query throws. A query that succeeds
                ' but finds no rows clears the displayed name, as it does when no client is set.
                Dim clientResult = DirectCast(APSV.DataLayer.Client_Search.Get(Nothing, .ClientID), Common.DAL.Framework.CacheItem)
                If Not clientResult.Success Then Throw New ScreenDataException(clientResult, False, False)
                Dim data = clientResult.Data
                If GeneralHelpers.IsNotEmpty(data) Then
                    .ClientIDFilterSelector.Value = data.Rows(0).Field(Of String)(Client_Search.Fields.ClientName).ToString()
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
