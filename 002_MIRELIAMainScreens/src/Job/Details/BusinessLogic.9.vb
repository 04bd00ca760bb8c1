' Handles the Job details screen's Save, Cancel and job workflow buttons, plus the grid leave
' events and display refreshes. Each Save handler first checks that its button's permission is
' Enabled. It then saves a form section through the shared data binder, or one or more grids in a
' fixed order, or both. A full screen refresh runs only when every step succeeds, and otherwise
' only the affected grids are reloaded and their error text is shown. The close, re-open, complete
' and issue-report functions run a data-layer procedure on the current JobID, report any failure
' in a message box, and mostly finish with a screen refresh.
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers.APSV

Namespace Job.Details
Partial Public Class BusinessLogic

#Region "Save Button Clicks"

    ''' <summary>
    ''' Saves the main form section first and then the timesheet summary grid. The grid save runs
    ''' only when Main_Save returns True. If Main_Save fails, nothing is refreshed and no message is
    ''' raised here.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim success As Boolean = True
        Dim continueSave As Boolean = True
        Dim partialSuccess As Boolean = False
        With _cfg.Fields
            ' Saving needs Enabled permission; without it the click is ignored without a message.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then
                Return
            End If
            'Pre-Save Custom Code Goes Here
            If _cfg.DataBinder.Main_PreSave = False Then
                Return
            End If
            success = _cfg.DataBinder.Main_Save
            If success Then partialSuccess = True
            If success Then
                ' The grid's Save result decides whether a full refresh or a grid-only refresh
                ' follows. For example, with ErrorCount 3 the stored message reads "3 record(s)
                ' could not be saved...".
                If continueSave Then continueSave = _cfg.DataBinder.TimesheetSummaryGrid_Save
                If .TimesheetSummaryGrid.IsPartialSuccess Then partialSuccess = True
                If .TimesheetSummaryGrid.HasError Then
                    .TimesheetSummaryGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .TimesheetSummaryGrid.ErrorCount)
                Else
                    ' Clearing the message when there are no errors keeps text from an earlier
                    ' failed save from being shown again.
                    .TimesheetSummaryGrid.SaveErrorMessage = Nothing
                End If

            End If

            'Refresh/Success Handling
            If success And continueSave Then
                ' Reached only when the form and the grid both saved, so the whole screen is
                ' reloaded.
                _cfg.Refresh()
            Else
                ' Here the form saved but the grid did not. Only the grid is reloaded, so the rest
                ' of the screen keeps its state, and the stored error text is then shown if the
                ' grid still reports errors.
                If success Then
                    _cfg.DataBinder.Refresh_TimesheetSummaryGrid()
                    If .TimesheetSummaryGrid.HasError Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.TimesheetSummaryGrid.SaveErrorMessage, False)
                End If

            End If
        End With
    End Sub
 ''' <summary>
 ''' Saves only the machine form section. It has no grid step, so after a successful Machine_Save
 ''' the screen is fully refreshed. On failure nothing further happens here.
 ''' </summary>
 Public Sub MachineSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim success As Boolean = True
        Dim continueSave As Boolean = True
        Dim partialSuccess As Boolean = False
        With _cfg.Fields
            ' Saving needs Enabled permission; without it the click is ignored without a message.
            If .MachineSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then
                Return
            End If
            'Pre-Save Custom Code Goes Here
            If _cfg.DataBinder.Machine_PreSave = False Then
                Return
            End If
            success = _cfg.DataBinder.Machine_Save
            If success Then partialSuccess = True
            'Refresh/Success Handling
            If success And continueSave Then
                _cfg.Refresh()
            End If
        End With
    End Sub


 ''' <summary>
 ''' Saves only the PM service grid and has no form-level pre-save or save. Because success starts
 ''' as True and is never changed, the grid block always runs once the permission check passes.
 ''' </summary>
 Public Sub JobPmServiceSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim success As Boolean = True
        Dim continueSave As Boolean = True
        Dim partialSuccess As Boolean = False
        With _cfg.Fields
            ' Saving needs Enabled permission; without it the click is ignored without a message.
            If .JobPmServiceSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then
                Return
            End If
            If success Then
                ' The outcome of the grid save alone chooses between a full refresh and a
                ' grid-only refresh with an error message.
                If continueSave Then continueSave = _cfg.DataBinder.JobPmServiceGrid_Save
                If .JobPmServiceGrid.IsPartialSuccess Then partialSuccess = True
                If .JobPmServiceGrid.HasError Then
                    .JobPmServiceGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .JobPmServiceGrid.ErrorCount)
                Else
                    .JobPmServiceGrid.SaveErrorMessage = Nothing
                End If

            End If

            'Refresh/Success Handling
            If success And continueSave Then
                _cfg.Refresh()
            Else
                If success Then
                    _cfg.DataBinder.Refresh_JobPmServiceGrid()
                    If .JobPmServiceGrid.HasError Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.JobPmServiceGrid.SaveErrorMessage, False)
                End If

            End If
        End With
    End Sub
    ''' <summary>
    ''' Saves three grids in this order: items checked, lathe and machining centre. Once one grid's
    ''' Save returns False, the later grids' Save calls are skipped. Their HasError checks still
    ''' run, so each grid's message reflects whatever error state it already holds.
    ''' </summary>
    Public Sub InstallationSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim success As Boolean = True
        Dim continueSave As Boolean = True
        Dim partialSuccess As Boolean = False
        With _cfg.Fields
            ' Saving needs Enabled permission; without it the click is ignored without a message.
            If .InstallationSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then
                Return
            End If
            If success Then
                ' This grid is saved first, so a failure here stops the lathe and machining centre
                ' grids from being saved in this click.
                If continueSave Then continueSave = _cfg.DataBinder.JobCheckList_ItemsCheckedGrid_Save
                If .JobCheckList_ItemsCheckedGrid.IsPartialSuccess Then partialSuccess = True
                If .JobCheckList_ItemsCheckedGrid.HasError Then
                    .JobCheckList_ItemsCheckedGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .JobCheckList_ItemsCheckedGrid.ErrorCount)
                Else
                    .JobCheckList_ItemsCheckedGrid.SaveErrorMessage = Nothing
                End If
                ' Reached only when the items-checked save succeeded. For example, if this returns
                ' False, the machining centre save below is not attempted, but all three grids are
                ' still reloaded afterwards.
                If continueSave Then continueSave = _cfg.DataBinder.MachineInstallation_LatheGrid_Save
                If .MachineInstallation_LatheGrid.IsPartialSuccess Then partialSuccess = True
                If .MachineInstallation_LatheGrid.HasError Then
                    .MachineInstallation_LatheGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .MachineInstallation_LatheGrid.ErrorCount)
                Else
                    .MachineInstallation_LatheGrid.SaveErrorMessage = Nothing
                End If
                ' Runs only when both earlier grid saves succeeded.
                If continueSave Then continueSave = _cfg.DataBinder.MachineInstallation_MachiningCentreGrid_Save
                If .MachineInstallation_MachiningCentreGrid.IsPartialSuccess Then partialSuccess = True
                If .MachineInstallation_MachiningCentreGrid.HasError Then
                    .MachineInstallation_MachiningCentreGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .MachineInstallation_MachiningCentreGrid.ErrorCount)
                Else
                    .MachineInstallation_MachiningCentreGrid.SaveErrorMessage = Nothing
                End If

            End If

            'Refresh/Success Handling
            If success And continueSave Then
                _cfg.Refresh()
            Else
                ' On any grid failure all three grids are reloaded, not just the one that failed.
                ' Each grid still in error then shows its own message box, one after another, in
                ' save order.
                If success Then
                    _cfg.DataBinder.Refresh_JobCheckList_ItemsCheckedGrid()
                    _cfg.DataBinder.Refresh_MachineInstallation_LatheGrid()
                    _cfg.DataBinder.Refresh_MachineInstallation_MachiningCentreGrid()
                    If .JobCheckList_ItemsCheckedGrid.HasError Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.JobCheckList_ItemsCheckedGrid.SaveErrorMessage, False)
                    If .MachineInstallation_LatheGrid.HasError Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.MachineInstallation_LatheGrid.SaveErrorMessage, False)
                    If .MachineInstallation_MachiningCentreGrid.HasError Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.MachineInstallation_MachiningCentreGrid.SaveErrorMessage, False)
                End If

            End If
        End With
    End Sub
    ''' <summary>
    ''' Saves three grids in this order: additional demo items, items demonstrated and job
    ''' operators. A False result from one grid skips the Save calls of the grids after it, while
    ''' the error-message bookkeeping still runs for all three.
    ''' </summary>
    Public Sub DemonstrationSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim success As Boolean = True
        Dim continueSave As Boolean = True
        Dim partialSuccess As Boolean = False
        With _cfg.Fields
            ' Saving needs Enabled permission; without it the click is ignored without a message.
            If .DemonstrationSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then
                Return
            End If
            If success Then
                ' First grid in the chain. Its failure prevents the items-demonstrated and
                ' operator grids from being saved in this click.
                If continueSave Then continueSave = _cfg.DataBinder.AdditionalDemoItemGrid_Save
                If .AdditionalDemoItemGrid.IsPartialSuccess Then partialSuccess = True
                If .AdditionalDemoItemGrid.HasError Then
                    .AdditionalDemoItemGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .AdditionalDemoItemGrid.ErrorCount)
                Else
                    .AdditionalDemoItemGrid.SaveErrorMessage = Nothing
                End If
                ' Runs only if the additional demo item grid saved.
                If continueSave Then continueSave = _cfg.DataBinder.JobCheckList_ItemsDemonstratedGrid_Save
                If .JobCheckList_ItemsDemonstratedGrid.IsPartialSuccess Then partialSuccess = True
                If .JobCheckList_ItemsDemonstratedGrid.HasError Then
                    .JobCheckList_ItemsDemonstratedGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .JobCheckList_ItemsDemonstratedGrid.ErrorCount)
                Else
                    .JobCheckList_ItemsDemonstratedGrid.SaveErrorMessage = Nothing
                End If
                ' Runs only if both earlier grids saved.
                If continueSave Then continueSave = _cfg.DataBinder.JobOperatorGrid_Save
                If .JobOperatorGrid.IsPartialSuccess Then partialSuccess = True
                If .JobOperatorGrid.HasError Then
                    .JobOperatorGrid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .JobOperatorGrid.ErrorCount)
                Else
                    .JobOperatorGrid.SaveErrorMessage = Nothing
                End If

            End If

            'Refresh/Success Handling
            If success And continueSave Then
                _cfg.Refresh()
            Else
                ' After a partial failure, all three grids are reloaded and then a separate
                ' message box is shown for each grid that still has errors.
                If success Then
                    _cfg.DataBinder.Refresh_AdditionalDemoItemGrid()
                    _cfg.DataBinder.Refresh_JobCheckList_ItemsDemonstratedGrid()
                    _cfg.DataBinder.Refresh_JobOperatorGrid()
                    If .AdditionalDemoItemGrid.HasError Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.AdditionalDemoItemGrid.SaveErrorMessage, False)
                    If .JobCheckList_ItemsDemonstratedGrid.HasError Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.JobCheckList_ItemsDemonstratedGrid.SaveErrorMessage, False)
                    If .JobOperatorGrid.HasError Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(.JobOperatorGrid.SaveErrorMessage, False)
                End If

            End If
        End With
    End Sub
    ''' <summary>
    ''' Saves only the service form section, gated by its own pre-save hook. A successful save
    ''' triggers a full screen refresh, and a failure ends the click without a message here.
    ''' </summary>
    Public Sub ServiceSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim success As Boolean = True
        Dim continueSave As Boolean = True
        Dim partialSuccess As Boolean = False
        With _cfg.Fields
            ' Saving needs Enabled permission; without it the click is ignored without a message.
            If .ServiceSaveButton.ControlPermissions.CurrentPermissionType <> CloudStreet.WinForms.Security.PermissionType.Enabled Then
                Return
            End If
            'Pre-Save Custom Code Goes Here
            If _cfg.DataBinder.Service_PreSave = False Then
                Return
            End If
            success = _cfg.DataBinder.Service_Save
            If success Then partialSuccess = True
            'Refresh/Success Handling
            If success And continueSave Then
                _cfg.Refresh()
            End If
        End With
    End Sub
#End Region

#Region "Button Clicks"

    ''' <summary>
    ''' Cancel behaves differently for new and existing jobs. A job with no JobID yet is treated as
    ''' new: the dirty flag is cleared so closing does not prompt about unsaved changes, permissions
    ''' are refreshed and the screen is closed. An existing job is reloaded through Refresh instead.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As System.EventArgs)
        With _cfg.Fields
            If .JobID.HasValue = False Then
                ' Clearing IsDirty must happen before CloseScreen, otherwise the close would still
                ' see pending edits on the new record.
                _cfg.DataBinder.IsDirty = False
                Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both, Nothing)
                CloudStreet.WinForms.Base.App.MainForm.CloseScreen(_cfg)
            Else
                _cfg.Refresh()
            End If
        End With
    End Sub

#End Region

#Region "Grid leave processes"

    ''' <summary>
    ''' When focus leaves the timesheet grid while the current row is the uncommitted new row and
    ''' grid validation fails, that row is deleted. This stops an incomplete new row from being left
    ''' behind. The null check guards against a grid with no current row.
    ''' </summary>
    Friend Sub TimesheetSummaryGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            If TimesheetSummaryGrid_IsValid() = False AndAlso .TimesheetSummaryGrid.CurrentRow(False) IsNot Nothing AndAlso .TimesheetSummaryGrid.CurrentRow(False).IsNewRow Then
                .TimesheetSummaryGrid.DeleteCurrentRow()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same rule for the PM service grid: an invalid new row is dropped when focus leaves the grid,
    ''' and existing rows are never deleted here.
    ''' </summary>
    Friend Sub JobPmServiceGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            If JobPmServiceGrid_IsValid() = False AndAlso .JobPmServiceGrid.CurrentRow(False) IsNot Nothing AndAlso .JobPmServiceGrid.CurrentRow(False).IsNewRow Then
                .JobPmServiceGrid.DeleteCurrentRow()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same leave rule for the items-checked grid. Only the uncommitted new row can be removed, and
    ''' only when validation fails.
    ''' </summary>
    Friend Sub JobCheckList_ItemsCheckedGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            If JobCheckList_ItemsCheckedGrid_IsValid() = False AndAlso .JobCheckList_ItemsCheckedGrid.CurrentRow(False) IsNot Nothing AndAlso .JobCheckList_ItemsCheckedGrid.CurrentRow(False).IsNewRow Then
                .JobCheckList_ItemsCheckedGrid.DeleteCurrentRow()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same leave rule for the lathe grid.
    ''' </summary>
    Friend Sub MachineInstallation_LatheGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            If MachineInstallation_LatheGrid_IsValid() = False AndAlso .MachineInstallation_LatheGrid.CurrentRow(False) IsNot Nothing AndAlso .MachineInstallation_LatheGrid.CurrentRow(False).IsNewRow Then
                .MachineInstallation_LatheGrid.DeleteCurrentRow()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same leave rule for the machining centre grid.
    ''' </summary>
    Friend Sub MachineInstallation_MachiningCentreGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            If MachineInstallation_MachiningCentreGrid_IsValid() = False AndAlso .MachineInstallation_MachiningCentreGrid.CurrentRow(False) IsNot Nothing AndAlso .MachineInstallation_MachiningCentreGrid.CurrentRow(False).IsNewRow Then
                .MachineInstallation_MachiningCentreGrid.DeleteCurrentRow()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same leave rule for the additional demo item grid.
    ''' </summary>
    Friend Sub AdditionalDemoItemGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            If AdditionalDemoItemGrid_IsValid() = False AndAlso .AdditionalDemoItemGrid.CurrentRow(False) IsNot Nothing AndAlso .AdditionalDemoItemGrid.CurrentRow(False).IsNewRow Then
                .AdditionalDemoItemGrid.DeleteCurrentRow()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same leave rule for the items-demonstrated grid.
    ''' </summary>
    Friend Sub JobCheckList_ItemsDemonstratedGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            If JobCheckList_ItemsDemonstratedGrid_IsValid() = False AndAlso .JobCheckList_ItemsDemonstratedGrid.CurrentRow(False) IsNot Nothing AndAlso .JobCheckList_ItemsDemonstratedGrid.CurrentRow(False).IsNewRow Then
                .JobCheckList_ItemsDemonstratedGrid.DeleteCurrentRow()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Same leave rule for the job operator grid.
    ''' </summary>
    Friend Sub JobOperatorGrid_Leave(ByVal sender As Object, ByVal e As EventArgs)
        With _cfg.Fields
            If JobOperatorGrid_IsValid() = False AndAlso .JobOperatorGrid.CurrentRow(False) IsNot Nothing AndAlso .JobOperatorGrid.CurrentRow(False).IsNewRow Then
                .JobOperatorGrid.DeleteCurrentRow()
            End If
        End With
    End Sub

#End Region

#Region "Other Method Overrides"

    ''' <summary>
    ''' Colours the job status box from the job's traffic light value. The fore colour is first
    ''' reset to empty and the read-only background set from index 12. Both are then overwritten
    ''' only when TrafficLightID has a value, so the index 12 background is the fallback for a
    ''' missing value.
    ''' </summary>
    Friend Sub ApplyTrafficLight()
        With _cfg.Fields
            .JobStatusNameTextBox.ForeColor = Drawing.Color.Empty
            .JobStatusNameTextBox.ReadOnlyBackColor = MIRELIA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID.HasValue Then
                .JobStatusNameTextBox.ForeColor = MIRELIA.Common.Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .JobStatusNameTextBox.ReadOnlyBackColor = MIRELIA.Common.Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            ' Permissions are re-applied after the colours change so the control's enabled or
            ' read-only appearance matches its current permission.
            .JobStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
    ''' <summary>
    ''' Shows record counts in two tab captions for a saved job, read from the cached screen data. A
    ''' new job with no JobID gets plain captions with no count.
    ''' </summary>
    Friend Sub ApplyTabCount()
        With _cfg.Fields
            If .JobID.HasValue Then
                .Tabs.SetCaption("JobPmService", "PM Service (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.JOBPMSERVICECOUNT, True) & ")")
                .Tabs.SetCaption("MachineIssue", "Issues and Actions (" & SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.Job.Fields.COUNTISSUES, True) & ")")
            Else
                .Tabs.SetCaption("JobPmService", "PM Service")
                .Tabs.SetCaption("MachineIssue", "Issues and Actions")
            End If
        End With
    End Sub

#End Region

#Region "Other Clicks"

    ''' <summary>
    ''' Runs the close procedure for the current job. It returns False and leaves the screen open
    ''' when the procedure fails. On success it closes the screen and then confirms with a message
    ''' showing the job number.
    ''' </summary>
    Friend Function CloseJob() As Boolean
        With _cfg.Fields
            Dim d As Boolean = True
            Dim procResult As DAL.Framework.ProcResult

            procResult = DataLayer.Job_Close.Execute(.JobID)

            If procResult.Success = False Then
                d = False
                ' Only failures that are not validation failures are logged. Validation failures
                ' are shown to the user without being logged.
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "CloseJob")
                Dim m As String = procResult.UserErrorMessage(Nothing, Nothing)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(m, False)
            End If

            If d = True Then
                MainForm.CloseScreen(_cfg)
            End If
            If d = True Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Service Call {0} has been closed", .FullJobNumberTextBox.Value), False)
            End If

            Return d
        End With
    End Function
    ''' <summary>
    ''' Asks for confirmation, and a No answer returns False before anything runs. Otherwise it
    ''' calls the re-open procedure and refreshes the screen whether or not the procedure succeeded,
    ''' so the displayed status always reflects the database after the attempt.
    ''' </summary>
    Friend Function CloseJob_ReOpen() As Boolean
        With _cfg.Fields
            Dim message As String = String.Format("Are you sure you want to re-open Job Number {0}?", .FullJobNumberTextBox.Value)
            If String.IsNullOrEmpty(message) = False Then
                If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo(message, False) = Windows.Forms.DialogResult.No Then Return False
            End If
            Dim success As Boolean = True
            Dim procResult As DAL.Framework.ProcResult
            procResult = DataLayer.Job_ReOpen.Execute(.JobID)
            If procResult.Success = False Then
                success = False
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "CloseJob_ReOpen")
                Dim m As String = procResult.UserErrorMessage(Nothing, Nothing)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(m, False)
            End If
            _cfg.Refresh()
            Return success
        End With
    End Function
    ''' <summary>
    ''' Can run the complete procedure twice: once with True when IsNotComplete is set, then once
    ''' with False when the complete check box is ticked. Each call reports its own failure, and
    ''' either failure makes the result False. The screen is refreshed in all cases, including when
    ''' neither condition holds and no procedure runs.
    ''' </summary>
    Friend Function CompleteJob() As Boolean
        With _cfg.Fields
            Dim success As Boolean = True
            Dim procResult As DAL.Framework.ProcResult
            ' GetValueOrDefault treats a missing value as False, so a null IsNotComplete skips
            ' this call.
            If .IsNotComplete.GetValueOrDefault Then
                procResult = DataLayer.Job_Complete.Execute(True, .JobID)
                If procResult.Success = False Then
                    success = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "CompleteJob")
                    Dim m As String = procResult.UserErrorMessage(Nothing, Nothing)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(m, False)
                End If
            End If
            If .IsCompleteCheckBox.IsChecked.GetValueOrDefault Then
                procResult = DataLayer.Job_Complete.Execute(False, .JobID)
                If procResult.Success = False Then
                    success = False
                    If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "CompleteJob")
                    Dim m As String = procResult.UserErrorMessage(Nothing, Nothing)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(m, False)
                End If
            End If
            _cfg.Refresh()
            Return success
        End With
    End Function

#Region "Issue Report"

    ''' <summary>
    ''' Issues the service report: a report issue date is required, then the issue procedure runs,
    ''' then the report is opened. If the procedure fails, the screen is refreshed and False is
    ''' returned without opening the report. If only opening the report fails, the result is False
    ''' but the issue procedure has already been applied.
    ''' </summary>
    Friend Function IssueReport_IsComplete() As Boolean

        With _cfg.Fields
            ' This check runs before any database call, so a missing date costs nothing but a
            ' message.
            If .ReportIssueDateDatePicker.Value Is Nothing Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("You must specify a Report Issue date before the Service Report can be Issued.", False)
                Return False
            End If
            Dim success As Boolean = True
            Dim procResult As DAL.Framework.ProcResult
            procResult = DataLayer.Job_IssueReport.Execute(.EngineerUID, .JobID)
            If procResult.Success = False Then
                success = False
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "IssueReport_IsComplete")
                Dim m As String = procResult.UserErrorMessage(Nothing, Nothing)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(m, False)
                _cfg.Refresh()
                Return False
            End If
            Dim cmResult As MIRELIA.Common.Structures.ICustomMethodResult
            ' The report is opened only after the issue procedure has succeeded.
            cmResult = _cfg.CustomMethods.OpenServiceIssueReport(Nothing, Nothing)
            ' A failed custom method shows its message only when it has one, so a silent failure
            ' just returns False.
            If cmResult.Success = False Then
                success = False
                If cmResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(cmResult.UserMessage, False)
            End If
            _cfg.Refresh()
            Return success
        End With
    End Function

    ''' <summary>
    ''' Same issue-report flow as IssueReport_IsComplete, with one extra step. After the date check
    ''' the user must confirm that the job is not complete, and answering No returns False before
    ''' the issue procedure runs.
    ''' </summary>
    Friend Function IssueReport_IsNotCompletePMService() As Boolean

        With _cfg.Fields
            If .ReportIssueDateDatePicker.Value Is Nothing Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("You must specify a Report Issue date before the Service Report can be Issued.", False)
                Return False
            End If
            Dim msg As String = "You have not confirmed if the Job is Complete. Are you sure this job is not complete?"
            If String.IsNullOrEmpty(msg) = False Then
                If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo(msg, False) = Windows.Forms.DialogResult.No Then
                    Return False
                End If
            End If
            Dim success As Boolean = True
            Dim procResult As DAL.Framework.ProcResult
            ' Reached only after the date check and a Yes answer. A failure here refreshes the
            ' screen and returns without opening the report.
            procResult = DataLayer.Job_IssueReport.Execute(.EngineerUID, .JobID)
            If procResult.Success = False Then
                success = False
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "IssueReport_IsNotCompletePMService")
                Dim m As String = procResult.UserErrorMessage(Nothing, Nothing)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(m, False)
                _cfg.Refresh()
                Return False
            End If
            Dim cmResult As MIRELIA.Common.Structures.ICustomMethodResult
            ' Opened only after the issue procedure succeeded. The screen is refreshed afterwards
            ' whether or not the report opened.
            cmResult = _cfg.CustomMethods.OpenServiceIssueReport(Nothing, Nothing)
            If cmResult.Success = False Then
                success = False
                If cmResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(cmResult.UserMessage, False)
            End If
            _cfg.Refresh()
            Return success
        End With
    End Function
    ''' <summary>
    ''' Same flow as IssueReport_IsNotCompletePMService, except that the confirmation asks whether
    ''' the repair is not complete. A No answer aborts before any database call.
    ''' </summary>
    Friend Function IssueReport_IsNotCompleteService() As Boolean

        With _cfg.Fields
            If .ReportIssueDateDatePicker.Value Is Nothing Then
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("You must specify a Report Issue date before the Service Report can be Issued.", False)
                Return False
            End If
            Dim msg As String = "You have not confirmed if the Repair is Complete. Are you sure this repair is not complete?"
            If String.IsNullOrEmpty(msg) = False Then
                If CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowYesNo(msg, False) = Windows.Forms.DialogResult.No Then
                    Return False
                End If
            End If
            Dim success As Boolean = True
            Dim procResult As DAL.Framework.ProcResult
            ' The same issue procedure as in the other two variants, keyed by the engineer UID and
            ' the job ID. A failure refreshes the screen and returns False.
            procResult = DataLayer.Job_IssueReport.Execute(.EngineerUID, .JobID)
            If procResult.Success = False Then
                success = False
                If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Job\Job.Details\BusinessLogic.vb", "IssueReport_IsNotCompleteService")
                Dim m As String = procResult.UserErrorMessage(Nothing, Nothing)
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(m, False)
                _cfg.Refresh()
                Return False
            End If
            Dim cmResult As MIRELIA.Common.Structures.ICustomMethodResult
            ' Opened only after a successful issue call. The final refresh runs whether or not the
            ' report opened.
            cmResult = _cfg.CustomMethods.OpenServiceIssueReport(Nothing, Nothing)
            If cmResult.Success = False Then
                success = False
                If cmResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(cmResult.UserMessage, False)
            End If
            _cfg.Refresh()
            Return success
        End With
    End Function

#End Region

#End Region

End Class
End Namespace
