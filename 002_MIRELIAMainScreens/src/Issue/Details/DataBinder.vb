' Loads one issue record into the Issue Details screen's fields and controls, fills its
' action-priority dropdown and action grid, and writes edits back or deletes the issue.
' RefreshControls resets the fields on first use, copies the spawn IssueID, then calls
' LoadScreenData, which stores the fetched record in SCREENDATA. Every later control assignment
' reads from that shared cache item. Refresh_IssueActionGrid separately fills IssueActionGrid_DATA
' and merges any rows the grid kept from a failed save. Main_PreSave and Main_Save write back to
' the database and clear IsDirty when the save succeeds.
Imports System.Windows.Forms
Imports CloudStreet
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures


Namespace Issue.Details

    ''' <summary>
    ''' The class responsible for:
    ''' 1) RefreshControls
    ''' 1b) LoadScreenData
    ''' (better name for class would be DataControlBinder)
    ''' 2) Validation (if any)
    ''' 3) Saving control data to database
    ''' (No UI component changes to any other type of control)
    ''' </summary>
    Public Class DataBinder

        ''' <summary>
        ''' Shared screen configuration: Fields holds the bound controls and values, and the flags
        ''' IsInitialised, IsAbortAndClose and HasRowVersionValidation are read or set here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' True if changes were made to the controls 
        ''' and SpawnParameters for a possible save
        ''' </summary>
        Public Property IsDirty As Boolean = False


        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Puts the issue record into SCREENDATA.CacheItem, or Nothing when there is no IssueID, so
        ''' RefreshControls must guard every read of the cache with IssueID.HasValue.
        ''' </summary>
        Private Sub LoadScreenData()

            With _cfg.Fields

                ' Load the screen data
                If .IssueID.HasValue Then
                    ' Issue.Get returns a cache item whose Success and IsSingleRow flags decide
                    ' whether the screen can show it.
                    Dim cacheitem As Framework.CacheItem = APSV.DataLayer.Issue.Get(.IssueID)
                    If Not cacheitem.Success Then
                        Throw New ScreenDataException(cacheitem)
                    ElseIf Not cacheitem.IsSingleRow Then
                        Throw New ScreenDataException(cacheitem, True)
                    Else
                        SCREENDATA.CacheItem = cacheitem
                    End If
                Else
                    SCREENDATA.CacheItem = Nothing

                End If

            End With

        End Sub

        ''' <summary>
        ''' Fills every bound field and control from the cached issue record; it throws
        ''' ScreenDataException if either the issue or the priority list fails to load.
        ''' </summary>
        Public Sub RefreshControls()

            With _cfg.Fields

                ' Events stay suppressed while values are set, so control change handlers do not
                ' fire for programmatic loads; the Finally below turns them back on even when an
                ' exception escapes.
                WFSV.IsSuppressEvents = True
                Try

                ' First time only - crucial as used for loading screen data
                If Not _cfg.IsInitialised Then

                    ' Get Form/Control initial values from the SpawnParameters
                    ' And set them to null/empty.

                    .ClientID = Nothing
                    ' These resets happen only while _cfg.IsInitialised is false, so later
                    ' refreshes keep the values already held instead of blanking them first.
                    .IsComplete = False
                    .IsNotComplete = False
                    .IssueFullTitle = Nothing
                    .IssueID = Nothing
                    .MachineID = Nothing
                    .TrafficLightID = Nothing

                    ' Controls are blanked before the load, so a new issue with no IssueID shows
                    ' empty values instead of anything left over.
                    .ActionPriorityIDComboBox.SelectedValue = Nothing
                    .AddedByUserDisplayNameTextBox.Value = Nothing
                    .AddedDateTimeTextBox.Value = Nothing
                    .ClientNameTextBox.Value = Nothing
                    .CompletedByUserDisplayNameTextBox.Value = Nothing
                    .CompletedDateTextBox.Value = Nothing
                    .DueDateDatePicker.Value = Nothing
                    .IssueDetailsTextBox.Value = Nothing
                    .IssueNumberTextBox.Value = Nothing
                    .IssueStatusNameTextBox.Value = Nothing
                    .IssueTitleTextBox.Value = Nothing
                    .MachineFullNameTextBox.Value = Nothing

                    '' Transfer SpawnParameters to the form and
                    '' apply any defaults
                    .IssueID = _cfg.SpawnParameters.IssueID

                End If

                ' Load the screen data
                LoadScreenData()

                ' When the configuration asks to abort, the method leaves before any control is
                ' filled, and IsDirty is left as it was.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' set controls from the screen data
                ' set the datasource for the dropdowns
                If .IssueID.HasValue Then
                    ' Safe only because IssueID has a value here, which means LoadScreenData set a
                    ' non-null single-row cache item.
                    .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Issue.Fields.CLIENTID)
                End If

                If .IssueID.HasValue Then
                    .IsComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Issue.Fields.ISCOMPLETE)
                ElseIf Not _cfg.IsInitialised Then
                    .IsComplete = False
                End If

                If .IssueID.HasValue Then
                    .IsNotComplete = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Issue.Fields.ISNOTCOMPLETE)
                ElseIf Not _cfg.IsInitialised Then
                    .IsNotComplete = False
                End If

                If .IssueID.HasValue Then
                    .IssueFullTitle = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Issue.Fields.ISSUEFULLTITLE)
                End If

                If .IssueID.HasValue Then
                    .MachineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Issue.Fields.MACHINEID)
                End If

                If .IssueID.HasValue Then
                    .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Issue.Fields.TRAFFICLIGHTID)
                End If

                ' Dropdowns - always load as blank option is required regardless
                SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = APSV.DataLayer.ActionPriority.Get()
                ' The priority list is fetched even for a new issue, since the combo box needs its
                ' list of options either way.
                If Not SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Success Then
                    Throw New ScreenDataException(SCREENDATA.ActionPriorityIDComboBox_CACHEITEM)
                End If
                ' Binds the combo box to the priority table, using the ID column as value and the
                ' name column as display text.
                .ActionPriorityIDComboBox.Initialize(
                    SCREENDATA.ActionPriorityIDComboBox_CACHEITEM.Data,
                    Silos.ActionPriority.Fields.ACTIONPRIORITYID,
                    Silos.ActionPriority.Fields.ACTIONPRIORITYNAME)

                ' The selected value is set after Initialize so it matches an item already in the
                ' bound list.
                If .IssueID.HasValue Then
                    .ActionPriorityIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Issue.Fields.ACTIONPRIORITYID)
                End If


                If .IssueID.HasValue Then
                    .AddedByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Issue.Fields.ADDEDBYUSERDISPLAYNAME)
                End If

                If .IssueID.HasValue Then
                    .AddedDateTimeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.Issue.Fields.ADDEDDATETIME)
                End If

                If .IssueID.HasValue Then
                    .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Issue.Fields.CLIENTNAME)
                End If

                If .IssueID.HasValue Then
                    .CompletedByUserDisplayNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Issue.Fields.COMPLETEDBYUSERDISPLAYNAME)
                End If

                If .IssueID.HasValue Then
                    .CompletedDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.Issue.Fields.COMPLETEDDATE)
                End If

                If .IssueID.HasValue Then
                    .DueDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of DateTime?)(Silos.Issue.Fields.DUEDATE)
                End If


                If .IssueID.HasValue Then
                    .IssueDetailsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Issue.Fields.ISSUEDETAILS)
                End If


                If .IssueID.HasValue Then
                    ' The issue number is read as a nullable integer and placed into the text
                    ' box's Value.
                    .IssueNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Issue.Fields.ISSUENUMBER)
                End If


                If .IssueID.HasValue Then
                    .IssueStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Issue.Fields.ISSUESTATUSNAME)
                End If


                If .IssueID.HasValue Then
                    .IssueTitleTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Issue.Fields.ISSUETITLE)
                End If


                If .IssueID.HasValue Then
                    .MachineFullNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Issue.Fields.MACHINEFULLNAME)
                End If

                Finally
                    ' Runs on normal exit, on the abort exit and on any exception, so events are
                    ' never left suppressed.
                    WFSV.IsSuppressEvents = False
                End Try

                ' Reached only after a full load, marking the freshly loaded controls as
                ' unchanged.
                IsDirty = False

            End With

        End Sub


        ''' <summary>
        ''' Copies the due date picker's current value into InitialValue; called after
        ''' RefreshControls, InitialValue then holds the loaded due date.
        ''' </summary>
        Public Sub SetControlInitialValues()

            With _cfg.Fields

                .DueDateDatePicker.InitialValue = .DueDateDatePicker.Value

            End With

        End Sub


        ''' <summary>
        ''' Loads the issue's actions into IssueActionGrid_DATA and shows them in the grid. Rows the
        ''' grid kept in ErrorData from a failed save are merged back in so the user can see and fix
        ''' them.
        ''' </summary>
        Public Sub Refresh_IssueActionGrid()

            With _cfg.Fields

                ' Load the screen data
                ' If adding from new and there is error data to add, the list is to be rebuilt from the
                ' supplied datatable
                If .IssueID.HasValue Then

                    ' The list is requested with False and Nothing for its other arguments,
                    ' filtered by the current IssueID.
                    IssueActionGrid_DATA.CacheItem = APSV.DataLayer.IssueAction_List.Get(False, .IssueID, Nothing)
                    If Not IssueActionGrid_DATA.CacheItem.Success Then
                        Throw New ScreenDataException(IssueActionGrid_DATA.CacheItem)
                    Else

                        ' Runtime permission is enabled before the data is shown; design
                        ' permission is set separately below.
                        .IssueActionGrid.ControlPermissions.RuntimePermissionType = WinForms.Security.PermissionType.Enabled

                        ' Add the extra columns - IsValid, IsDeleted, HasChanged, ErrorFlag, ErrorText
                        ' Take a reference to the alterable datatable
                        With IssueActionGrid_DATA.CacheItem.Data

                            '#Region "Extra IsValid, IsDeleted, HasChanged, ErrorFlag & ErrorText columns"
                            ' These columns are mandatory on all grids

                            .Columns.Add(New DataColumn(Fields.IssueActionGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                            ' The extra status columns get defaults, so rows loaded from the
                            ' database start valid, not deleted, unchanged and without error.
                            .Columns.Add(New DataColumn(Fields.IssueActionGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New DataColumn(Fields.IssueActionGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New DataColumn(Fields.IssueActionGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                            .Columns.Add(New DataColumn(Fields.IssueActionGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
                            '#End region "Extra IsValid, IsDeleted, HasChanged, ErrorFlag & ErrorText columns"

                        End With

                        ' ErrorData holds rows from an earlier failed save. Unsaved rows are added
                        ' back at the top, and existing rows are overwritten with the user's
                        ' values.
                        If .IssueActionGrid.ErrorData IsNot Nothing Then

                            ' add the additional record - must not get too smart here and add to the IssueActionGrid_DATA
                            ' there may have been changed which mean that some records don't exist.
                            ' 1) InsertAt(0)
                            ' 2) Mark as new
                            ' 3) Do not allow the row header to edit a record
                            Dim errorList As New List(Of String)
                            ' errorList collects only update rows whose database row has gone; it
                            ' is later used both for the message and for the error-button
                            ' decision.
                            For Each errorRecord As DataRow In .IssueActionGrid.ErrorData.Rows

                                ' A null ActionID marks a row that was never saved, so it is
                                ' treated as an insert.
                                Dim ActionID As Integer? = errorRecord.Field(Of Integer?)(Fields.IssueActionGrid_Columns.ActionID.ColumnName)

                                ' Add
                                If Not ActionID.HasValue Then
                                    Dim newrow As DataRow = IssueActionGrid_DATA.CacheItem.Data.NewRow
                                    newrow.ItemArray = errorRecord.ItemArray
                                    ' Each new row goes to index 0, so with several unsaved rows
                                    ' the last one processed ends up first in the grid.
                                    IssueActionGrid_DATA.CacheItem.Data.Rows.InsertAt(newrow, 0)
                                Else
                                    ' Update
                                    ' Has user edited something that no longer is in the database?
                                    Dim row = (From mrow As DataRow In IssueActionGrid_DATA.CacheItem.Data.Rows Where mrow.Field(Of Integer?)(Fields.IssueActionGrid_Columns.ActionID.ColumnName) = ActionID)
                                    ' No database row matches this ActionID any more, so the edit
                                    ' cannot be placed on the grid and is reported instead.
                                    If Not row.Any Then
                                        ' Reassign the error data to the display data
                                        Dim errortext As String = errorRecord.Field(Of String)(Fields.IssueActionGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                        ' Builds the ActionID column name, ": " and the ID, then
                                        ' the error text from its first "*" onward; for example,
                                        ' text "Bad *Required" with ID 42 adds "*Required". Null
                                        ' text or text without "*" adds nothing after the ID.
                                        errorList.Add($"{Fields.IssueActionGrid_Columns.ActionID.ColumnName}: {ActionID}{vbCrLf}{If(errortext?.Contains("*"), errortext.Substring(errortext.IndexOf("*")) & vbCrLf, "")}")
                                    Else
                                        ' Replace values
                                        IssueActionGrid_DATA.CacheItem.Data.Rows(IssueActionGrid_DATA.CacheItem.Data.Rows.IndexOf(row(0))).ItemArray = errorRecord.ItemArray
                                    End If
                                End If

                            Next
                            ' One message lists all unmatched rows together, so the user is not
                            ' shown a separate box per row.
                            If errorList.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf}{vbCrLf}Rows affected:{vbCrLf}{vbCrLf}{String.Join(vbCrLf, errorList.ToArray())}")

                            ' Compares all error rows with those that could not be placed: 3 error
                            ' rows with 1 unmatched gives 3 > 1, so the error button is read-only;
                            ' with all 3 unmatched it is disabled, as no row on the grid has an
                            ' error to show.
                            If .IssueActionGrid.ErrorData.Rows.Count > errorList.Count Then Fields.IssueActionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly Else Fields.IssueActionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Disabled

                            ' The merged error rows hold unsaved changes, so the grid is marked
                            ' dirty to keep them for another save.
                            .IssueActionGrid.IsDirty = True

                        Else

                            Fields.IssueActionGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Disabled
                            ' Fresh data with no error rows means the grid has no pending changes.
                            .IssueActionGrid.IsDirty = False

                        End If

                        ' Force an update of the grid data
                        .IssueActionGrid.ErrorData = Nothing
                        ' ErrorData is cleared before the refresh, so the same error rows are not
                        ' merged again on the next call.
                        .IssueActionGrid.RefreshGrid(IssueActionGrid_DATA.CacheItem.Data, Nothing)
                        .IssueActionGrid.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Enabled

                    End If

                Else
                    ' With no saved issue there is nothing to list actions against, so the grid is
                    ' disabled.
                    .IssueActionGrid.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Disabled
                End If

                ' Applies whichever design permission was chosen above to the grid.
                .IssueActionGrid.ControlPermissions.ApplyPermissionType()

            End With

        End Sub


        ''' <summary>
        ''' Returns the full title read from the issue record, or whatever IssueFullTitle already
        ''' holds when there is no IssueID.
        ''' </summary>
        Public Function GetScreenSubTitle() As String

            With _cfg.Fields
                Return .IssueFullTitle
            End With

        End Function


        ''' <summary>
        ''' Collects validation messages in l; any collected are shown in one box, joined by line
        ''' breaks, and make the function return False.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            With _cfg.Fields

                Dim l As New List(Of String)

                ' Validation tests

                If l.Count > 0 Then WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, l), False)

                ' True means no message was collected, so the save may continue.
                Return l.Count = 0

            End With

        End Function


        ''' <summary>
        ''' Saves the edited fields through Issue.Save; on success the returned key becomes IssueID,
        ''' on failure the error is logged and shown.
        ''' </summary>
        Public Function Main_Save() As Boolean

            With _cfg.Fields

                ' Only the priority, due date, details, title and machine are sent with the
                ' IssueID; the display-only text boxes are not saved.
                Dim result As Framework.ProcResult = APSV.DataLayer.Issue.Save(
                    .ActionPriorityIDComboBox.SelectedValue,
                    .DueDateDatePicker.Value,
                    .IssueDetailsTextBox.Value,
                    .IssueID,
                    .IssueTitleTextBox.Value,
                    .MachineID)

                If result.Success Then

                    ' Set the primary key after successful save on the app
                    ' layer as it is important that database changes are
                    ' not reversed as a result of this Set in case an error occurred
                    ' if kept in the Saves method of the containging class of this function
                    .IssueID = result.ReturnValue
                    ' IsDirty is cleared only after a successful save, so failed saves leave the
                    ' screen marked as changed.
                    IsDirty = False

                Else

                    ' Only non-validation failures are logged; every failure is shown to the user.
                    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())

                End If

                ' Copied whether or not the save succeeded, so the caller can see a row-version
                ' conflict from this attempt.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation

                Return result.Success

            End With

        End Function


        ''' <summary>
        ''' Deletes the issue by its current IssueID and returns True on success; on failure it logs
        ''' non-validation errors, shows the message and returns False.
        ''' </summary>
        Public Function Delete() As Boolean

            ' The key comes from Fields, so after a save of a new issue it is the ID returned by
            ' that save.
            Dim result As Framework.ProcResult = APSV.DataLayer.Issue.Delete(_cfg.Fields.IssueID)

            If result.Success Then

                Return True

            Else

                ' As in Main_Save, validation failures are shown but not logged.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage())
                Return False

            End If

        End Function

    End Class

End Namespace
