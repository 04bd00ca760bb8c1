' Loads the issue list screen's filter controls and grid from the data layer, working on the
' control set held by the Configuration passed in. RefreshMainFilters fills each filter drop-down,
' applies defaults or spawn values on the first pass, and enables the filter button only when
' Filters_IsValid passes. Refresh_Grid queries issues using the current filter values. Before
' binding, it adds bookkeeping columns and merges rows kept in the grid's ErrorData back into the
' fresh result. Any data-layer call reporting failure is raised as a ScreenDataException, which
' ends the refresh at that point.
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports CloudStreet.WinForms.Controls.GridView
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.DAL.Framework
Imports System.ComponentModel
Imports CloudStreet.WinForms.Controls.Base
Imports Telerik.WinControls.Data

Namespace Issue.List

    Public Class DataBinder

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' No method here changes this flag. Refresh_Grid updates the grid's own IsDirty instead.
        ''' </summary>
        Public Property IsDirty As Boolean = False

        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub

        Public Sub Refresh_Grid()
            With _cfg.Fields

                Grid_DATA.CacheItem = APSV.DataLayer.Issue_List.Get(.ActionPriorityIDFilterComboBox.SelectedValue, .ClientID, .IssueNumberFilterTextBox.Value, .JobIDFilterComboBox.SelectedValue, .MachineIDFilterComboBox.SelectedValue, .RegionIDFilterComboBox.SelectedValue, .FilterIssueStatusIDFilterComboBox.SelectedValue)

                ' A failed query throws before anything else changes, so the grid keeps its
                ' previous rows and its ErrorData.
                If Grid_DATA.CacheItem.Success = False Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)

                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                Dim gridData As Data.DataTable = Grid_DATA.CacheItem.Data

                ' These columns are added before the merge so the fresh table carries the
                ' bookkeeping columns that error rows also hold, such as the error text read
                ' below. That keeps the ItemArray copies aligned. Fresh rows default to valid, not
                ' deleted, unchanged and without error.
                gridData.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                gridData.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})

                gridData.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                gridData.Columns.Add(New Data.DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                ' Each kept error row is merged by IssueID. A matching fresh row is overwritten, a
                ' row without an ID is inserted as new, and a row whose ID is no longer returned
                ' is collected for a message.
                If .Grid.ErrorData IsNot Nothing Then
                    Dim errorList As New List(Of String)

                    For Each row As Data.DataRow In .Grid.ErrorData.Rows

                        Dim rowID? As Integer = row.Field(Of Integer?)(Fields.Grid_Columns.IssueID.ColumnName)

                        If rowID.HasValue Then
                            Dim r = From drv As Data.DataRow In gridData.Rows
                                    Where drv.Field(Of Integer?)(Fields.Grid_Columns.IssueID.ColumnName) = rowID
                                    Select drv

                            If r.Any = False Then
                                Dim errtext As String = row.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' Only the part of the error text from the first asterisk onward
                                ' is appended. For example, "Save failed *Number in use"
                                ' contributes "*Number in use". Text without an asterisk adds
                                ' nothing beyond the ID line.
                                errorList.Add(
                                    $"{Fields.Grid_Columns.IssueID.ColumnName}: {rowID}{vbCr & vbLf}{If(errtext?.Contains("*"), errtext.Substring(errtext.IndexOf("*")) & vbCr & vbLf, "")}")
                            Else
                                ' The whole row is replaced, including its bookkeeping flags, so
                                ' the user sees the edited values and their error state rather
                                ' than the stored ones.
                                gridData.Rows(gridData.Rows.IndexOf(r(0))).ItemArray = row.ItemArray
                            End If
                        Else
                            Dim newRow As Data.DataRow = gridData.NewRow
                            newRow.ItemArray = row.ItemArray
                            ' Each new row goes to position 0, so with two ID-less rows A then B,
                            ' B ends up first and A second.
                            gridData.Rows.InsertAt(newRow, 0)
                        End If
                    Next

                    If errorList.Count > 0 Then
                        MessageBoxHelper.ShowOK(
                            $"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{"" & vbCr & vbLf & vbCr & vbLf}Rows affected:{"" & vbCr & vbLf & vbCr & vbLf}{String.Join(vbCr & vbLf, errorList.ToArray)}", False)
                    End If

                    ' The error button stays usable only if at least one error row was merged. For
                    ' example, 3 error rows with 1 unmatched gives 3 > 1, so ReadOnly. 2 rows with
                    ' both unmatched gives 2 > 2 false, so Disabled.
                    If .Grid.ErrorData.Rows.Count > errorList.Count Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    End If

                    ' The grid is marked dirty because its rows now include values carried over
                    ' from ErrorData, not only the fresh query.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    .Grid.IsDirty = False
                End If

                ' Clearing ErrorData stops the same rows from being merged again on the next
                ' refresh.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(gridData, Nothing)

                ' This applies the Enabled runtime permission set before the merge together with
                ' the grid's other permission settings.
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub

        Public Sub RefreshMainFilters()

            With _cfg.Fields
                ' Event suppression is raised while controls are repopulated. The Finally block
                ' lowers it even when a lookup throws.
                WFSV.IsSuppressEvents = True
                Try

                ' On the first pass only, every filter is cleared. The client filter is then
                ' seeded from the spawn parameters when the screen was opened with them.
                If _cfg.IsInitialised = False Then
                    .ClientID = Nothing
                    .MachineIDFilterComboBox.SelectedValue = Nothing
                    .JobIDFilterComboBox.SelectedValue = Nothing
                    .IssueNumberFilterTextBox.Value = Nothing
                    .FilterIssueStatusIDFilterComboBox.SelectedValue = Nothing
                    .ActionPriorityIDFilterComboBox.SelectedValue = Nothing
                    .RegionIDFilterComboBox.SelectedValue = Nothing
                End If

                If _cfg.IsInitialised = False Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .ClientID = _cfg.SpawnParameters.ClientID
                    End If
                End If

                ' Each lookup list is fetched again and its combo re-initialised on every call,
                ' not only on the first pass.
                FILTER_PANEL_DATA.JobID_CACHEITEM = APSV.DataLayer.Job_SimpleList.Get(Nothing, False, Nothing)

                If FILTER_PANEL_DATA.JobID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobID_CACHEITEM, False, False)

                .JobIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobID_CACHEITEM.Data, Job_SimpleList.Fields.JOBID, Job_SimpleList.Fields.FULLJOBNUMBER)

                FILTER_PANEL_DATA.FilterIssueStatusID_CACHEITEM = APSV.DataLayer.IssueStatus.Get()
                If FILTER_PANEL_DATA.FilterIssueStatusID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.FilterIssueStatusID_CACHEITEM, False, False)
                .FilterIssueStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.FilterIssueStatusID_CACHEITEM.Data, MIRELIA.Common.DAL.Silos.IssueStatus.Fields.ISSUESTATUSID, MIRELIA.Common.DAL.Silos.IssueStatus.Fields.ISSUESTATUSNAME)

                If _cfg.IsInitialised = False Then
                    If _cfg.SpawnParameters.HasSpawnCallValue = False Then
                        ' The status filter is preselected to -1 only on the first pass and only
                        ' without spawn values. A spawned screen keeps the empty status set above.
                        .FilterIssueStatusIDFilterComboBox.SelectedValue = -1
                    End If
                End If

                FILTER_PANEL_DATA.ActionPriorityID_CACHEITEM = APSV.DataLayer.ActionPriority.Get()

                If FILTER_PANEL_DATA.ActionPriorityID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.ActionPriorityID_CACHEITEM, False, False)

                .ActionPriorityIDFilterComboBox.Initialize(FILTER_PANEL_DATA.ActionPriorityID_CACHEITEM.Data, MIRELIA.Common.DAL.Silos.ActionPriority.Fields.ACTIONPRIORITYID, MIRELIA.Common.DAL.Silos.ActionPriority.Fields.ACTIONPRIORITYNAME)

                FILTER_PANEL_DATA.RegionID_CACHEITEM = APSV.DataLayer.Region.Get(False)

                If FILTER_PANEL_DATA.RegionID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.RegionID_CACHEITEM, False, False)

                .RegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.RegionID_CACHEITEM.Data, MIRELIA.Common.DAL.Silos.Region.Fields.REGIONID, MIRELIA.Common.DAL.Silos.Region.Fields.REGIONNAME)

                ' The machine list depends on the client. It is loaded and enabled only when a
                ' ClientID exists; otherwise the machine filter is cleared and made read-only.
                If .ClientID.HasValue Then

                    FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, False, Nothing, Nothing)

                    If FILTER_PANEL_DATA.MachineID_CACHEITEM.Success = False Then Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False, False)

                    .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)

                    If _cfg.IsInitialised = False Then
                        If _cfg.SpawnParameters.HasSpawnCallValue Then
                            ' A spawned first pass also selects the spawn machine, after the list
                            ' for the spawn client has been loaded.
                            .MachineIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.MachineID
                        End If
                    End If

                    .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                Else
                    .MachineIDFilterComboBox.SelectedValue = Nothing
                    .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                ' ClientID Filter Selector
                ClientIDFilterSelector_SetDisplayValue()

                Finally
                    WFSV.IsSuppressEvents = False
                End Try

                ' Validity is checked after events are restored. The filter button is enabled only
                ' when the issue number passes the range check.
                If _cfg.DataBinder.Filters_IsValid Then
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If
            End With
        End Sub

        Public Function Filters_IsValid() As Boolean
            With _cfg.Fields

                ' An empty issue number is accepted. A value outside the box's bounds fails; for
                ' example, with MinValue 1, a value of 0 returns False.
                If .IssueNumberFilterTextBox.Value IsNot Nothing AndAlso .IssueNumberFilterTextBox.Value < .IssueNumberFilterTextBox.MinValue Then Return False
                If .IssueNumberFilterTextBox.Value IsNot Nothing AndAlso .IssueNumberFilterTextBox.Value > .IssueNumberFilterTextBox.MaxValue Then Return False

                Return True
            End With
        End Function

        ''' <summary>
        ''' Shows the selected client's name in the selector. The name is looked up by ClientID, and
        ''' the selector is cleared when no client is set.
        ''' </summary>
        Public Sub ClientIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .ClientID.HasValue Then
                    Dim clientResult As CacheItem = APSV.DataLayer.Client_Search.Get(Nothing, .ClientID)
                    If clientResult.Success = False Then Throw New ScreenDataException(clientResult, False, False)
                    Dim qClient As Data.DataTable = clientResult.Data

                    If IsNotEmpty(qClient) Then
                        ' Uses the first returned row's client name. An empty result clears the
                        ' selector instead of throwing.
                        .ClientIDFilterSelector.Value = qClient.Rows(0).Field(Of String)(Client_Search.Fields.CLIENTNAME).ToString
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
