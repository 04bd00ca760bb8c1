' Handles user actions on the job details screen's grids and on one filter combo box. Button
' clicks either open editor dialogs or screens for the clicked row, reloading the screen through
' _cfg when a dialog returns something other than a plain cancel, or mark the grid's current row
' for deletion. Deletion removes rows that have no database key and toggles a deleted flag on rows
' that have one, then marks the grid dirty and calls that grid's GridChanged handler. Row clicks
' on an error button column show the row's error text, and double clicks route into the button
' click handlers when the button's permissions allow it. The PM section filter clears cached grid
' data and refreshes the PM service tab, turning any failure into a screen abort.
Imports MIRELIA.Common.CacheManagement
Imports MIRELIA.Common.Screens.Cache
Imports MIRELIA.Common.Screens.Factories
Imports MIRELIA.Common.Security
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Structures.Cache
Imports MIRELIA.Main.Screens.Job.Details.Data
Imports MIRELIA.Common.DataActions
Imports MIRELIA.Common.Helpers

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Layout.Screens.Spinners
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports System.Data.SqlClient


Imports MIRELIA.Common.Structures.Cache.CacheItem
Imports MIRELIA.Common.Interfaces
Imports CloudStreet.WinForms.Reporting
Imports MIRELIA.Common.Reports.Product.Job
Imports CloudStreet.WinForms.Screens.Dialogs

Namespace Job.Details

    Partial Public Class BusinessLogic

#Region "  Grid - Button Click Handlers & Related Code  "

        ''' <summary>
        ''' Only the add timesheet and delete buttons act here; any other button name falls through
        ''' the Select Case and does nothing. The add button works on the row passed in, while the
        ''' delete button ignores that parameter and works on the grid's CurrentRow.
        ''' </summary>
        Public Sub TimesheetSummaryGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields

                Select Case buttonName
                    Case "TIMESHEETSUMMARYGRID_ADDTIMESHEETBUTTON"
                        ' A row without a JobEngineerID is ignored, so the dialog opens only for
                        ' rows that carry an engineer link for this job.
                        If row.Value(Fields.TimesheetSummaryGrid_Columns.JobEngineerID) IsNot Nothing Then
                            ' Client, job and machine come from the screen's own fields and only
                            ' the engineer comes from the clicked row, so the editor is always
                            ' opened against the job shown on this screen.
                            Dim result As ScreenResult _
                                = App.MainForm.OpenDialog(GetType(Timesheet.Editor.Configuration),
                                                          New Timesheet.Editor.SpawnParameters With
                                                          {
                                                            .ClientID = _cfg.Fields.ClientID,
                                                            .EngineerUID = row.Value(Fields.TimesheetSummaryGrid_Columns.EngineerUID),
                                                            .JobID = _cfg.Fields.JobID,
                                                            .MachineID = _cfg.Fields.MachineID
                                                          })

                            ' The screen reloads unless the dialog was cancelled, and a cancelled
                            ' dialog still reloads when HasRowVersionValidation is set. For
                            ' example, Cancel with no row version flag leaves the grid as it is,
                            ' while OK, or Cancel with the flag set, reloads everything through
                            ' _cfg.Refresh.
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If

                        End If

                    ' Deletion works in two ways: rows with no key are dropped from the grid,
                    ' while rows with a key stay in it and only have COLUMN_ISDELETED switched.
                    Case "TIMESHEETSUMMARYGRID_DELETEBUTTON"
                        'Only delete the current row if it actually exists on the database.
                        If .TimesheetSummaryGrid.CurrentRow.IsAdded = False AndAlso .TimesheetSummaryGrid.CurrentRow.Value(Fields.TimesheetSummaryGrid_Columns.JobEngineerID) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        ' A key of Nothing or DBNull means the row is removed outright. This is
                        ' reached for rows added in this session and also for rows that are not
                        ' added but whose key is DBNull, because the guard above only rejects a
                        ' key of Nothing.
                        If .TimesheetSummaryGrid.CurrentRow.Value(Fields.TimesheetSummaryGrid_Columns.JobEngineerID) Is Nothing OrElse
                        .TimesheetSummaryGrid.CurrentRow.Value(Fields.TimesheetSummaryGrid_Columns.JobEngineerID) Is DBNull.Value Then
                            .TimesheetSummaryGrid.DeleteCurrentRow()

                        Else
                            ' Toggling rather than setting means a second click undoes the mark: a
                            ' stored row with ISDELETED False becomes True, and clicking delete on
                            ' it again sets it back to False.
                            .TimesheetSummaryGrid.CurrentRow.Value(Fields.TimesheetSummaryGrid_Columns.COLUMN_ISDELETED) _
                                = Not .TimesheetSummaryGrid.CurrentRow.Value(Fields.TimesheetSummaryGrid_Columns.COLUMN_ISDELETED)
                        End If
                        ' Repainting shows the new deleted state at once, and IsDirty is set
                        ' before the change handler runs so the handler sees the grid as changed.
                        .TimesheetSummaryGrid.RepaintCurrentRow()
                        .TimesheetSummaryGrid.IsDirty = True

                        'Only changed the screen state to changed, but not the Current Row. This is so we can just do 
                        'an IsDirty check on the current row and primary datatabe already have all the rows.
                        TimesheetSummaryGrid_GridChanged(.TimesheetSummaryGrid, .TimesheetSummaryGrid.CurrentRow)


                End Select
            End With
        End Sub


        ''' <summary>
        ''' Applies the same delete rules as the timesheet grid, keyed on AdditionalDemoItemID; only
        ''' the delete button name is handled.
        ''' </summary>
        Public Sub AdditionalDemoItemGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields

                Select Case buttonName
                    Case "ADDITIONALDEMOITEMGRID_DELETEBUTTON"
                        'Only delete the current row if it actually exists on the database.
                        If .AdditionalDemoItemGrid.CurrentRow.IsAdded = False AndAlso .AdditionalDemoItemGrid.CurrentRow.Value(Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemID) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        ' A missing or DBNull AdditionalDemoItemID means the row was never stored,
                        ' so it is removed rather than flagged.
                        If .AdditionalDemoItemGrid.CurrentRow.Value(Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemID) Is Nothing OrElse _
                        .AdditionalDemoItemGrid.CurrentRow.Value(Fields.AdditionalDemoItemGrid_Columns.AdditionalDemoItemID) Is DBNull.Value Then
                            .AdditionalDemoItemGrid.DeleteCurrentRow()

                        Else
                            ' A stored row is only flagged, and repeated clicks flip the flag back
                            ' and forth.
                            .AdditionalDemoItemGrid.CurrentRow.Value(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ISDELETED) _
                                = Not .AdditionalDemoItemGrid.CurrentRow.Value(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ISDELETED)
                        End If

                        .AdditionalDemoItemGrid.RepaintCurrentRow()
                        .AdditionalDemoItemGrid.IsDirty = True

                        'Only changed the screen state to changed, but not the Current Row. This is so we can just do 
                        'an IsDirty check on the current row and primary datatabe already have all the rows.
                        AdditionalDemoItemGrid_GridChanged(.AdditionalDemoItemGrid, .AdditionalDemoItemGrid.CurrentRow)


                End Select
            End With
        End Sub

        ''' <summary>
        ''' Applies the same delete rules to the items demonstrated checklist grid, keyed on
        ''' JobChecklistID.
        ''' </summary>
        Public Sub JobCheckList_ItemsDemonstratedGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields

                Select Case buttonName
                    Case "JOBCHECKLIST_ITEMSDEMONSTRATEDGRID_DELETEBUTTON"
                        'Only delete the current row if it actually exists on the database.
                        If .JobCheckList_ItemsDemonstratedGrid.CurrentRow.IsAdded = False AndAlso .JobCheckList_ItemsDemonstratedGrid.CurrentRow.Value(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.JobChecklistID) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        ' No JobChecklistID, either Nothing or DBNull, means the row is removed
                        ' from the grid instead of flagged.
                        If .JobCheckList_ItemsDemonstratedGrid.CurrentRow.Value(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.JobChecklistID) Is Nothing OrElse _
                        .JobCheckList_ItemsDemonstratedGrid.CurrentRow.Value(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.JobChecklistID) Is DBNull.Value Then
                            .JobCheckList_ItemsDemonstratedGrid.DeleteCurrentRow()

                        Else
                            .JobCheckList_ItemsDemonstratedGrid.CurrentRow.Value(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISDELETED) _
                                = Not .JobCheckList_ItemsDemonstratedGrid.CurrentRow.Value(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ISDELETED)
                        End If

                        .JobCheckList_ItemsDemonstratedGrid.RepaintCurrentRow()
                        .JobCheckList_ItemsDemonstratedGrid.IsDirty = True

                        'Only changed the screen state to changed, but not the Current Row. This is so we can just do 
                        'an IsDirty check on the current row and primary datatabe already have all the rows.
                        JobCheckList_ItemsDemonstratedGrid_GridChanged(.JobCheckList_ItemsDemonstratedGrid, .JobCheckList_ItemsDemonstratedGrid.CurrentRow)


                End Select
            End With
        End Sub

        ''' <summary>
        ''' Applies the same delete rules to the operator grid, keyed on OperatorID.
        ''' </summary>
        Public Sub JobOperatorGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields

                Select Case buttonName
                    Case "JOBOPERATORGRID_DELETEBUTTON"
                        'Only delete the current row if it actually exists on the database.
                        If .JobOperatorGrid.CurrentRow.IsAdded = False AndAlso .JobOperatorGrid.CurrentRow.Value(Fields.JobOperatorGrid_Columns.OperatorID) Is Nothing Then
                            MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                            Exit Sub
                        End If

                        ' No OperatorID means the row is removed; otherwise its deleted flag is
                        ' toggled below.
                        If .JobOperatorGrid.CurrentRow.Value(Fields.JobOperatorGrid_Columns.OperatorID) Is Nothing OrElse _
                        .JobOperatorGrid.CurrentRow.Value(Fields.JobOperatorGrid_Columns.OperatorID) Is DBNull.Value Then
                            .JobOperatorGrid.DeleteCurrentRow()

                        Else
                            .JobOperatorGrid.CurrentRow.Value(Fields.JobOperatorGrid_Columns.COLUMN_ISDELETED) _
                                = Not .JobOperatorGrid.CurrentRow.Value(Fields.JobOperatorGrid_Columns.COLUMN_ISDELETED)
                        End If

                        .JobOperatorGrid.RepaintCurrentRow()
                        .JobOperatorGrid.IsDirty = True

                        'Only changed the screen state to changed, but not the Current Row. This is so we can just do 
                        'an IsDirty check on the current row and primary datatabe already have all the rows.
                        JobOperatorGrid_GridChanged(.JobOperatorGrid, .JobOperatorGrid.CurrentRow)


                End Select
            End With
        End Sub


        ''' <summary>
        ''' Handles three buttons for the clicked row, each guarded by the row having an IssueID; a
        ''' row with no IssueID does nothing for any of them.
        ''' </summary>
        Public Sub MachineIssueGrid_ButtonClick(sender As Object, buttonName As String, row As GridRow)
            With _cfg.Fields

                Select Case buttonName
                    Case "MACHINEISSUEGRID_EDITISSUEBUTTON"
                        If row.Value(Fields.MachineIssueGrid_Columns.IssueID) IsNot Nothing Then
                            ' The issue screen is opened with OpenScreen rather than as a dialog,
                            ' so no result is awaited and this screen is not refreshed afterwards.
                            App.MainForm.OpenScreen(GetType(Issue.Details.Configuration),
                                                    New Issue.Details.SpawnParameters() With {
                                                        .IssueID = row.Value(Fields.MachineIssueGrid_Columns.IssueID)
                                                    },
                                                    False)
                        End If

                    Case "MACHINEISSUEGRID_EDITISSUEACTIONBUTTON"

                        If row.Value(Fields.MachineIssueGrid_Columns.IssueID) IsNot Nothing Then
                            ' The action editor dialog is opened for the row's ActionID, and its
                            ' result decides whether this screen reloads.
                            Dim result As ScreenResult =
                        App.MainForm.OpenDialog(GetType(IssueAction.Editor.Configuration),
                            New IssueAction.Editor.SpawnParameters() With {
                                .ActionID = row.Value(Fields.MachineIssueGrid_Columns.ActionID)
                                    })

                            ' Same reload rule as the timesheet dialog: any result but Cancel, or
                            ' a Cancel with HasRowVersionValidation, reloads the screen.
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If

                        End If

                    ' The add action dialog is opened with the clicked row's IssueID passed as
                    ' PrevIssueID.
                    Case "MACHINEISSUEGRID_ADDISSUEACTION_ADDBUTTON"
                        If row.Value(Fields.MachineIssueGrid_Columns.IssueID) IsNot Nothing Then
                            Dim result As ScreenResult =
                        App.MainForm.OpenDialog(GetType(IssueAction_Add.Editor.Configuration),
                            New IssueAction_Add.Editor.SpawnParameters() With {
                                .PrevIssueID = row.Value(Fields.MachineIssueGrid_Columns.IssueID)
                                    })

                            ' Reloads under the same rule, so a newly added action appears only
                            ' after _cfg.Refresh.
                            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                                _cfg.Refresh()
                            End If

                        End If

                End Select
            End With
        End Sub

#End Region


#Region "  Grid - Row Click Handlers  "

        ''' <summary>
        ''' Shows a row's stored error message when its error button cell is clicked. Clicks in any
        ''' other column, or on rows whose error flag is not True, do nothing, and AndAlso means the
        ''' flag is read only after the column matches.
        ''' </summary>
        Friend Sub TimesheetSummaryGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields

                If column.Equals(Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORFLAG), Boolean) = True Then
                    ' An empty error text falls through to the generic message instead of showing
                    ' a blank box.
                    If row.Value(Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.TimesheetSummaryGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same error display rule for PM service rows: error button column plus a True error flag.
        ''' </summary>
        Friend Sub JobPmServiceGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields

                If column.Equals(Fields.JobPmServiceGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.JobPmServiceGrid_Columns.COLUMN_ERRORFLAG), Boolean) = True Then
                    If row.Value(Fields.JobPmServiceGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.JobPmServiceGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same error display rule for the items checked checklist grid.
        ''' </summary>
        Friend Sub JobCheckList_ItemsCheckedGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields

                If column.Equals(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORFLAG), Boolean) = True Then
                    If row.Value(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.JobCheckList_ItemsCheckedGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same error display rule for the lathe installation grid.
        ''' </summary>
        Friend Sub MachineInstallation_LatheGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields

                If column.Equals(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORFLAG), Boolean) = True Then
                    If row.Value(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.MachineInstallation_LatheGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same error display rule for the machining centre installation grid.
        ''' </summary>
        Friend Sub MachineInstallation_MachiningCentreGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields

                If column.Equals(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORFLAG), Boolean) = True Then
                    If row.Value(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.MachineInstallation_MachiningCentreGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same error display rule for additional demo item rows.
        ''' </summary>
        Friend Sub AdditionalDemoItemGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields

                If column.Equals(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORFLAG), Boolean) = True Then
                    If row.Value(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.AdditionalDemoItemGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same error display rule for the items demonstrated checklist grid.
        ''' </summary>
        Friend Sub JobCheckList_ItemsDemonstratedGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields

                If column.Equals(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORFLAG), Boolean) = True Then
                    If row.Value(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.JobCheckList_ItemsDemonstratedGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With
        End Sub

        ''' <summary>
        ''' Same error display rule for operator rows.
        ''' </summary>
        Friend Sub JobOperatorGrid_RowClick(sender As Object, column As GridColumn, row As GridRow)
            With _cfg.Fields

                If column.Equals(Fields.JobOperatorGrid_Columns.COLUMN_ERRORBUTTON) AndAlso CType(row.Value(Fields.JobOperatorGrid_Columns.COLUMN_ERRORFLAG), Boolean) = True Then
                    If row.Value(Fields.JobOperatorGrid_Columns.COLUMN_ERRORTEXT) <> "" Then
                        MessageBoxHelper.ShowOK(CStr(row.Value(Fields.JobOperatorGrid_Columns.COLUMN_ERRORTEXT)), False)
                    Else
                        MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                    End If
                End If

            End With
        End Sub


#End Region

#Region "  Grid - Row Double Click Handlers  "

        ''' <summary>
        ''' Double-clicking a timesheet row runs the add timesheet action for that row, but only if
        ''' the permission test below passes; otherwise the double click is ignored.
        ''' </summary>
        Friend Sub TimesheetSummaryGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                ' Double-click acts only when the button would be usable. That means Enabled
                ' permission, or ReadOnly when the button is neither a data action nor modal.
                If Fields.TimesheetSummaryGrid_Columns.AddTimesheetButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse _
                    (Fields.TimesheetSummaryGrid_Columns.AddTimesheetButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
                    AndAlso Fields.TimesheetSummaryGrid_Columns.AddTimesheetButton.IsDataAction = False _
                    AndAlso Fields.TimesheetSummaryGrid_Columns.AddTimesheetButton.ControlPermissions.IsModal = False) Then

                    ' Going through the button handler means the double click keeps the same
                    ' JobEngineerID guard and the same reload rule.
                    TimesheetSummaryGrid_ButtonClick(sender, "TIMESHEETSUMMARYGRID_ADDTIMESHEETBUTTON", row)

                End If
            End With
        End Sub

        ''' <summary>
        ''' Applies the timesheet grid's permission rule to EditIssueButton: Enabled, or ReadOnly on
        ''' a button that is neither a data action nor modal.
        ''' </summary>
        Friend Sub MachineIssueGrid_RowDoubleClick(sender As Object, row As GridRow)
            With _cfg.Fields
                If Fields.MachineIssueGrid_Columns.EditIssueButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse _
                    (Fields.MachineIssueGrid_Columns.EditIssueButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
                    AndAlso Fields.MachineIssueGrid_Columns.EditIssueButton.IsDataAction = False _
                    AndAlso Fields.MachineIssueGrid_Columns.EditIssueButton.ControlPermissions.IsModal = False) Then

                    ' Going through the button handler keeps the IssueID guard, so a double click
                    ' on a row with no IssueID opens nothing.
                    MachineIssueGrid_ButtonClick(sender, "MACHINEISSUEGRID_EDITISSUEBUTTON", row)

                End If
            End With
        End Sub


#End Region

        ''' <summary>
        ''' Runs when the PM section filter changes. It drops the cached PM service grid data and
        ''' then refreshes that tab's grids, and any exception aborts the screen.
        ''' </summary>
        Public Sub JobPmService_PMSectionIDFilterComboBox_SelectedValueChanged(sender As Object, e As System.EventArgs)

            Try
                With _cfg.Fields

                    ' The tally is raised only around the cache reset and is back to its earlier
                    ' count before the refresh below is called.
                    _cfg.TabFilterEventTally.Increment()

                    'This one call as GetFilterData does a make rows for all section dates.
                    JobPmServiceGrid_DATA.CacheItem = Nothing

                    _cfg.TabFilterEventTally.Decrement()

                    ' Passes on the combo box's sender and event args to the tab refresh.
                    _cfg.BusinessLogic.RefreshGrids_JobPmServiceTab(sender, e)

                End With

            Catch ex As ScreenDataException
                ' Screen data errors keep their own error type, message, parameter text and user
                ' message when the screen is aborted.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                ' Any other exception aborts with error type 19 and passes on the exception
                ' itself.
                _cfg.SetAbortAndClose(19, , ex)

            Finally
                ' Finally also runs when no exception was thrown, so an abort flag set during the
                ' refresh leads to the critical error report as well.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)

            End Try

        End Sub

    End Class


End Namespace
