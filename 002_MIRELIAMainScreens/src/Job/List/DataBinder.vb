' Loads and binds the data of a job list screen through the controls in the shared configuration's
' Fields. Refresh_Grid fetches jobs for the current filter values, adds status columns, merges any
' pending grid error rows back in and hands the table to the grid. RefreshMainFilters fills the
' filter combo boxes from data-layer lookups, applies defaults or spawn parameters on first load,
' and enables the machine filter only while a client is set. It then names the chosen client
' through ClientIDFilterSelector_SetDisplayValue and sets the filter button from Filters_IsValid.
' Any failed data-layer result raises ScreenDataException.
Imports MIRELIA.Common
Imports MIRELIA.Common.Extensions
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.Enumeration
Imports MIRELIA.Common.DAL.Silos
Imports CloudStreet.WinForms
Namespace Job.List
    Public Class DataBinder


#Region "Declares"
        ''' <summary>
        ''' Holds the Fields, the IsInitialised flag, the SpawnParameters and the DataBinder that
        ''' every method reads and writes.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property IsDirty As Boolean = False
#End Region

#Region "Constructors"
        Public Sub New(configuration As Configuration)
            _cfg = configuration
        End Sub
#End Region

#Region "1. Main Grid refresh"
        Public Sub Refresh_Grid()
            With _cfg.Fields

                ' The nine filter values are passed by position, so their order must match the
                ' Job_List.Get parameters; the result is kept in Grid_DATA.CacheItem.
                Grid_DATA.CacheItem = APSV.DataLayer.Job_List.Get(.FromDateFilterDatePicker.Value,
                                                              .ToDateFilterDatePicker.Value,
                                                              .ClientID,
                                                              .JobNumberFilterTextBox.Value,
                                                              .JobStatusIDFilterComboBox.SelectedValue,
                                                              .JobTypeIDFilterComboBox.SelectedValue,
                                                              .MachineIDFilterComboBox.SelectedValue,
                                                              .MainRegionIDFilterComboBox.SelectedValue,
                                                              .MinEngineerUIDFilterComboBox.SelectedValue)
                ' A failed fetch throws before the grid is touched, so the grid keeps its old rows
                ' and ErrorData is not cleared.
                If Not Grid_DATA.CacheItem.Success Then Throw New ScreenDataException(Grid_DATA.CacheItem, False, False)
                ' This enabled state takes effect only when ApplyPermissionType runs at the end.
                .Grid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled
                Dim dt As DataTable = Grid_DATA.CacheItem.Data

                ' With these defaults each fetched row starts valid, not deleted, unchanged,
                ' unflagged and with empty error text. Error rows are later copied in by
                ' ItemArray, by position, so ErrorData must have this same column layout.
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                dt.Columns.Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                '-- Adding grid errors (rows where a change has been skipped to error because of a broken business rule
                If .Grid.ErrorData IsNot Nothing Then
                    ' Collects one message entry for each error row whose job is no longer in the
                    ' fetched data.
                    Dim error_rows_not_updated As List(Of String) = New List(Of String)
                    For Each erow As DataRow In .Grid.ErrorData.Rows
                        ' A JobID of Nothing marks an error row for a new, unsaved record; these
                        ' go to the Else branch and are inserted.
                        Dim jobID = erow.Field(Of Integer?)(Fields.Grid_Columns.JobID.ColumnName)
                        If jobID IsNot Nothing Then
                            ' Finds fetched rows with the same JobID; only the first match is
                            ' overwritten below.
                            Dim rows As IEnumerable(Of DataRow) = dt.Rows.Cast(Of Object).[Select](Function(row) DirectCast(row, DataRow)).Where(Function(row) row.Field(Of Integer?)(Fields.Grid_Columns.JobID.ColumnName) = jobID).[Select](Of DataRow)(Function(row) row)
                            If Not rows.Any Then
                                Dim errorText = erow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' The message keeps only the text from the first '*' onward
                                ' (nothing where there is none).
                                Dim errorMessage = If(errorText?.Contains("*"), errorText.Substring(errorText.IndexOf("*")), "")
                                ' For JobID 42 with error text "Save failed *End date missing",
                                ' the entry is the JobID column name, ": 42", a line break, "*End
                                ' date missing" and another line break.
                                error_rows_not_updated.Add($"{Fields.Grid_Columns.JobID.ColumnName}: {jobID}{vbCrLf}{errorMessage + vbCrLf}")
                            Else
                                dt.Rows(dt.Rows.IndexOf(rows(0))).ItemArray = erow.ItemArray() 'This will NOT change the rowstate but replace the current values with the error values.
                            End If
                        Else
                            ' The new row is built from the grid's table so its columns match,
                            ' then placed at the top so unsaved error rows appear first.
                            Dim new_row = dt.NewRow()
                            new_row.ItemArray = erow.ItemArray()
                            dt.Rows.InsertAt(new_row, 0)
                        End If
                    Next
                    ' All missing rows are reported together in one message after the loop, not
                    ' one box per row.
                    If error_rows_not_updated.Count > 0 Then MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, error_rows_not_updated.ToArray())}", False)
                    ' The error button becomes read-only when at least one error row reached the
                    ' grid, by overwrite or insert. With 3 error rows and 1 missing, 3 > 1 gives
                    ' ReadOnly; with 2 error rows both missing it is Disabled.
                    If (.Grid.ErrorData.Rows.Count > error_rows_not_updated.Count) Then
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
                    Else
                        Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    End If
                    ' The grid is marked dirty whenever error data existed, even if none of it
                    ' could be shown.
                    .Grid.IsDirty = True
                Else
                    Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = PermissionType.Disabled
                    .Grid.IsDirty = False
                End If

                ' Clearing ErrorData stops the next refresh from applying the same errors again.
                .Grid.ErrorData = Nothing
                .Grid.RefreshGrid(dt, Nothing)
                ' Applied last so the enabled state and the error button permission both hold on
                ' the newly bound grid.
                .Grid.ControlPermissions.ApplyPermissionType()

            End With
        End Sub
#End Region

#Region "2. Filter Panel filters values (enum and database bound values)"

        '''=============================================================================
        ''' <summary>
        ''' 2. FilterPanel filters
        ''' 
        ''' 1. Initializes the filters if Not initialised
        ''' 2. If ClientID has been set, allow bespoke options
        ''' </summary>
        '''=============================================================================
        Public Sub RefreshMainFilters()

            With _cfg.Fields

                ' The Try/Finally resets the flag even when a lookup throws, so it is never left
                ' set after this method.
                WFSV.IsSuppressEvents = True
                Try

                ' On first load every filter is cleared, including ClientID, which is a value on
                ' Fields rather than a control.
                If Not _cfg.IsInitialised Then
                    .JobTypeIDFilterComboBox.SelectedValue = Nothing
                    .ClientID = Nothing
                    .MachineIDFilterComboBox.SelectedValue = Nothing
                    .JobNumberFilterTextBox.Value = Nothing
                    .JobStatusIDFilterComboBox.SelectedValue = Nothing
                    .MinEngineerUIDFilterComboBox.SelectedValue = Nothing
                    .MainRegionIDFilterComboBox.SelectedValue = Nothing
                    .FromDateFilterDatePicker.Value = Nothing
                    .ToDateFilterDatePicker.Value = Nothing
                End If

                '-- Job Type
                FILTER_PANEL_DATA.JobTypeID_CACHEITEM = APSV.DataLayer.JobType.Get()
                If Not FILTER_PANEL_DATA.JobTypeID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobTypeID_CACHEITEM, False, False)
                .JobTypeIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobTypeID_CACHEITEM.Data, JobType.Fields.JOBTYPEID, JobType.Fields.JOBTYPENAME)
                ' The spawn client is set after the reset, so the client-dependent block below
                ' already sees it on first load.
                If Not _cfg.IsInitialised Then
                    If _cfg.SpawnParameters.HasSpawnCallValue Then
                        .ClientID = _cfg.SpawnParameters.ClientID
                    End If
                End If


                '-- Job Status
                FILTER_PANEL_DATA.JobStatusID_CACHEITEM = APSV.DataLayer.JobStatus.Get
                If Not FILTER_PANEL_DATA.JobStatusID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.JobStatusID_CACHEITEM, False, False)
                .JobStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.JobStatusID_CACHEITEM.Data, JobStatus.Fields.JOBSTATUSID, JobStatus.Fields.JOBSTATUSNAME)
                ' On first load without spawn values the status filter defaults to -2; with spawn
                ' values it stays cleared.
                If Not _cfg.IsInitialised Then If Not _cfg.SpawnParameters.HasSpawnCallValue Then .JobStatusIDFilterComboBox.SelectedValue = -2

                '-- Minimum Engineer User Id (closing enineer)
                FILTER_PANEL_DATA.MinEngineerUID_CACHEITEM = APSV.DataLayer.DBUser_SimpleList.Get(False, True, False)
                If Not FILTER_PANEL_DATA.MinEngineerUID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.MinEngineerUID_CACHEITEM, False, False)
                ' Engineers, regions, job types and statuses are reloaded on every call, not only
                ' on first load.
                .MinEngineerUIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MinEngineerUID_CACHEITEM.Data, DBUser_SimpleList.Fields.DBUSERID, DBUser_SimpleList.Fields.DISPLAYNAME)

                '-- Main Region
                FILTER_PANEL_DATA.MainRegionID_CACHEITEM = APSV.DataLayer.Region.Get(False)
                If Not FILTER_PANEL_DATA.MainRegionID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.MainRegionID_CACHEITEM, False, False)
                .MainRegionIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MainRegionID_CACHEITEM.Data, Silos.Region.Fields.REGIONID, Silos.Region.Fields.REGIONNAME)

                '-- Filters dependant on ClientID
                If .ClientID IsNot Nothing Then

                    '-- Machine
                    FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, False, Nothing, Nothing)
                    ' The machine list is loaded only for the selected client, so changing the
                    ' client needs this method run again.
                    If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then Throw New ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False, False)
                    .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)
                    ' A spawned MachineID is applied only on first load and only when a client is
                    ' set, since without one this block is skipped.
                    If Not _cfg.IsInitialised Then
                        If _cfg.SpawnParameters.HasSpawnCallValue Then
                            .MachineIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.MachineID
                        End If
                    End If
                    .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

                Else

                    ' Without a client the machine filter is cleared and made read-only, but its
                    ' list is not reloaded and keeps its previous items.
                    .MachineIDFilterComboBox.SelectedValue = Nothing
                    .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly

                End If

                '-- Filter Selector dispay names
                Me.ClientIDFilterSelector_SetDisplayValue()
                Finally
                    ' The flag is reset here, before the filter button permission is set after the
                    ' Try block.
                    WFSV.IsSuppressEvents = False
                End Try

                '-- Set filter button state to indicate whether options are selected (expanded) i.e. not the default
                If _cfg.DataBinder.Filters_IsValid Then
                    ' The filter button is enabled only while every checked filter lies within its
                    ' control's range.
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                Else
                    .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                End If

            End With

        End Sub
        ''' <summary>
        ''' Returns False as soon as the job number or either date lies outside its control's
        ''' MinValue and MaxValue; an empty job number is skipped. The = True wrapper lets a
        ''' comparison that yields Nothing, as a lifted nullable comparison does for an empty value,
        ''' fall through instead of returning False.
        ''' </summary>
        Public Function Filters_IsValid() As Boolean

            With _cfg.Fields

                '-- Job Number
                If .JobNumberFilterTextBox.Value IsNot Nothing Then
                    If .JobNumberFilterTextBox.Value < .JobNumberFilterTextBox.MinValue Then Return False
                    If .JobNumberFilterTextBox.Value > .JobNumberFilterTextBox.MaxValue Then Return False
                End If

                '-- From Date
                If ((.FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue) = True) Then Return False
                If ((.FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue) = True) Then Return False

                '-- To Date
                If ((.ToDateFilterDatePicker.Value < .ToDateFilterDatePicker.MinValue) = True) Then Return False
                If ((.ToDateFilterDatePicker.Value > .ToDateFilterDatePicker.MaxValue) = True) Then Return False


                Return True
            End With
        End Function

        ''' <summary>
        ''' Sets the client selector's text from the CLIENTNAME of the first row Client_Search
        ''' returns for ClientID. An empty result or no ClientID clears the text, so the selector
        ''' never shows a stale name.
        ''' </summary>
        Public Sub ClientIDFilterSelector_SetDisplayValue()
            With _cfg.Fields
                If .ClientID IsNot Nothing Then
                    ' Nothing goes in the first argument and ClientID in the second, so the search
                    ' runs by ID alone.
                    Dim clientResult = APSV.DataLayer.Client_Search.Get(Nothing, .ClientID)
                    If Not clientResult.Success Then Throw New ScreenDataException(clientResult, False, False)
                    Dim dt As DataTable = clientResult.Data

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
#End Region

    End Class
End Namespace
