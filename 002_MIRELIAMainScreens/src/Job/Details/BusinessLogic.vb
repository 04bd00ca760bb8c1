' Handles the events of a job details screen: tab switches, buttons that open related timesheet,
' engineer and issue-action screens, action buttons whose behaviour is chosen from mutually
' exclusive flags, keyboard shortcuts, and per-tab grid refreshes. Every member works through the
' Configuration handed to the constructor, which supplies the Fields, the DataBinder, the sibling
' BusinessLogic and the abort-and-close state. Dialog handlers reload the screen only when the
' binder holds no unsaved edits and the dialog returned something worth showing. Each grid refresh
' runs in the same order: initialise the grid, recompute its child button state, then reload data
' only when needed. Methods wrapped in Try turn exceptions into an abort request, and their
' Finally blocks report a critical error whenever that request is set.
Imports MIRELIA.Common.Helpers.GeneralHelpers
Imports MIRELIA.Common.Structures
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Screens

Namespace Job.Details

    Partial Public Class BusinessLogic

#Region " Configuration "

#Region " Declarations "

        ''' <summary>
        ''' Set once in the constructor and never replaced; every handler reaches controls, data
        ''' binding and the sibling logic methods through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Backing value for CurrentState; RefreshState_TimesheetSummaryGrid does not read it and
        ''' builds a fresh State from GetState instead.
        ''' </summary>
        Private _currentState As State

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Stores the configuration with no check, so a Nothing config only fails later, on the
        ''' first handler that dereferences _cfg.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            Me._cfg = config
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Friend and read-only, so other code in this assembly can read the state but cannot
        ''' assign it through this property.
        ''' </summary>
        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

#End Region

#End Region

#Region " Methods "

        ''' <summary>
        ''' Any tab switch reloads the whole screen through _cfg.Refresh, whichever tab was chosen;
        ''' unlike the dialog handlers below, there is no IsDirty check here.
        ''' </summary>
        Friend Sub TabChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            _cfg.Refresh()
        End Sub

#Region " Main Tab "

        ''' <summary>
        ''' Opens the timesheet list through OpenScreen rather than OpenDialog, passing the current
        ''' job's client, job number and machine; nothing here waits on a result, so no refresh
        ''' follows.
        ''' </summary>
        Public Sub MAIN_VIEWTIMESHEETBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                'open  
                App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.Timesheet.List.Configuration), New MIRELIA.Main.Screens.Timesheet.List.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, .JobNumber = _cfg.Fields.JobNumber, .MachineID = _cfg.Fields.MachineID}, False)
            End With
        End Sub

        ''' <summary>
        ''' Opens the job engineer editor as a dialog keyed on the current JobID and uses the
        ''' returned ScreenResult to decide whether to reload.
        ''' </summary>
        Public Sub MAIN_ADDJOBENGINEERBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                'open  
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.JobEngineer.Editor.Configuration), New MIRELIA.Main.Screens.JobEngineer.Editor.SpawnParameters() With {.JobID = _cfg.Fields.JobID})
                ' A reload is skipped while the binder holds unsaved edits, so that changes typed
                ' on this screen are not overwritten by freshly loaded data.
                If Not _cfg.DataBinder.IsDirty Then
                    ' Reloads unless the dialog was cancelled, but a cancelled dialog still
                    ' triggers a reload when it flagged a row-version check. Example: OK gives a
                    ' reload; Cancel with HasRowVersionValidation False gives none; Cancel with it
                    ' True gives a reload.
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub

#End Region

#Region " Machine Issue Tab "

        ''' <summary>
        ''' Opens the issue-action dialog for the current client, job and machine, then applies the
        ''' same dirty and result rules as the engineer dialog.
        ''' </summary>
        Public Sub MACHINEISSUE_ADDISSUEACTION_ADDBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                'open  
                Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.IssueAction_Add.Editor.Configuration), New MIRELIA.Main.Screens.IssueAction_Add.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID, .JobID = _cfg.Fields.JobID, .MachineID = _cfg.Fields.MachineID})
                ' Same guard as the engineer dialog: pending edits on this screen block the reload
                ' whatever the dialog returned.
                If Not _cfg.DataBinder.IsDirty Then
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        _cfg.Refresh()
                    End If
                End If
            End With
        End Sub
#End Region

#Region " Action Buttons (Exec) "

        ''' <summary>
        ''' One button serves two actions, picked by the IsNotClosed and IsJobClosed flags; exactly
        ''' one flag must be true or nothing runs.
        ''' </summary>
        Public Sub CloseJobButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.fields
#Region " Assignment logic "

                Dim IsNotClosed As Boolean = .IsNotClosed.Value
                Dim IsJobClosed As Boolean = .IsJobClosed.Value
                ' trueCount is the number of flags that are set, and the action runs only when it
                ' equals one.
                Dim trueCount As Integer = BoolCount(IsNotClosed, IsJobClosed)
                ' Example: both flags False gives 0 and the "no valid action" message; both True
                ' gives 2 and the "more than one" message. In either case the error is logged,
                ' shown in an OK box and no job method is called.
                If trueCount <> 1 Then
                    Dim errorString As String = String.Empty
                    If trueCount = 0 Then errorString = "There is no valid action for this button"
                    If trueCount > 1 Then errorString = "There is more than one valid action for this button"
                    MainForm.LogScreenRuntimeError(errorString)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(errorString, False)
                Else
#Region " True action logic "

                    ' Since exactly one flag is True at this point, only one of these two lines
                    ' fires, and their order does not matter.
                    If IsNotClosed Then _cfg.BusinessLogic.CloseJob()
                    If IsJobClosed Then _cfg.BusinessLogic.CloseJob_ReOpen()

#End Region

                End If

#End Region

            End With
        End Sub

        ''' <summary>
        ''' Both flags lead to the same CompleteJob call, but exactly one must still be true. When
        ''' IsNotComplete is True and the checkbox is also ticked, the count is 2 and the button
        ''' shows an error instead of completing the job.
        ''' </summary>
        Public Sub Service_JobCompleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.fields
#Region " Assignment logic "

                Dim IsNotComplete As Boolean = .IsNotComplete.Value
                ' This flag comes from the checkbox's IsChecked value rather than a computed
                ' field, so it follows what the user has ticked on screen.
                Dim IsCompleteCheckBox As Boolean = .IsCompleteCheckBox.IsChecked.Value
                Dim trueCount As Integer = BoolCount(IsNotComplete, IsCompleteCheckBox)
                If trueCount <> 1 Then
                    Dim errorString As String = String.Empty
                    If trueCount = 0 Then errorString = "There is no valid action for this button"
                    If trueCount > 1 Then errorString = "There is more than one valid action for this button"
                    MainForm.LogScreenRuntimeError(errorString)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(errorString, False)
                Else
#Region " True action logic "

                    If IsNotComplete Then _cfg.BusinessLogic.CompleteJob()
                    If IsCompleteCheckBox Then _cfg.BusinessLogic.CompleteJob()

#End Region

                End If

#End Region

            End With
        End Sub

        ''' <summary>
        ''' Three flags map to three different report methods; the same exactly-one rule decides
        ''' whether any of them runs.
        ''' </summary>
        Public Sub Service_IssueReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.fields
#Region " Assignment logic "

                Dim IsNotCompleteAndPMService As Boolean = .IsNotCompleteAndPMService.Value
                Dim IsNotCompleteAndService As Boolean = .IsNotCompleteAndService.Value
                Dim IsCompleteCheckBox As Boolean = .IsCompleteCheckBox.IsChecked.Value
                ' Example: IsNotCompleteAndPMService True, IsNotCompleteAndService False and the
                ' checkbox unticked gives a count of 1, so only IssueReport_IsNotCompletePMService
                ' runs. With both service flags True the count is 2 and the error branch runs.
                Dim trueCount As Integer = BoolCount(IsNotCompleteAndPMService, IsNotCompleteAndService, IsCompleteCheckBox)
                If trueCount <> 1 Then
                    Dim errorString As String = String.Empty
                    If trueCount = 0 Then errorString = "There is no valid action for this button"
                    If trueCount > 1 Then errorString = "There is more than one valid action for this button"
                    MainForm.LogScreenRuntimeError(errorString)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(errorString, False)
                Else
#Region " True action logic "

                    If IsNotCompleteAndPMService Then _cfg.BusinessLogic.IssueReport_IsNotCompletePMService()
                    If IsNotCompleteAndService Then _cfg.BusinessLogic.IssueReport_IsNotCompleteService()
                    If IsCompleteCheckBox Then _cfg.BusinessLogic.IssueReport_IsComplete()

#End Region

                End If

#End Region

            End With
        End Sub

#End Region


        ''' <summary>
        ''' Maps keys to focus moves and tab-specific save and cancel actions. F7, F8, F11 and F12
        ''' only move focus, while Alt+S and Alt+C also run a handler, but only when the button is
        ''' Enabled and its tab is selected.
        ''' </summary>
        Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            Try
                With _cfg

                    ' F7 and F8 differ only in the Boolean passed to SelectNextControl; both start
                    ' from the screen's ActiveControl. Each branch ends with Exit Sub, so a single
                    ' key press never reaches a later branch.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F12 Then
                        'key shortcuts okay for hide or disabled buttons.
                        If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
                        ' Tabs are matched by their name as a string; a selected tab whose name
                        ' matches none of these six selects nothing.
                        If .Fields.Tabs.SelectedTab = "Machine" Then _cfg.Fields.MachineSaveButton.Select()
                        If .Fields.Tabs.SelectedTab = "JobPmService" Then _cfg.Fields.JobPmServiceSaveButton.Select()
                        If .Fields.Tabs.SelectedTab = "Installation" Then _cfg.Fields.InstallationSaveButton.Select()
                        If .Fields.Tabs.SelectedTab = "Demonstration" Then _cfg.Fields.DemonstrationSaveButton.Select()
                        If .Fields.Tabs.SelectedTab = "Service" Then _cfg.Fields.ServiceSaveButton.Select()
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        'run code if visible/enabled and in correct tabpage.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            ' The button is selected before its handler is called directly with
                            ' Nothing for sender and e, so the save handlers must work without
                            ' either argument.
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        ' Each tab's save check is independent, but SelectedTab can equal only one
                        ' name, so at most one save handler runs. A save button whose permission
                        ' is anything other than Enabled is skipped even on its own tab.
                        If .Fields.MachineSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Machine" Then
                            .Fields.MachineSaveButton.Select()
                            .BusinessLogic.MachineSaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.JobPmServiceSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "JobPmService" Then
                            .Fields.JobPmServiceSaveButton.Select()
                            .BusinessLogic.JobPmServiceSaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.InstallationSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Installation" Then
                            .Fields.InstallationSaveButton.Select()
                            .BusinessLogic.InstallationSaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.DemonstrationSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Demonstration" Then
                            .Fields.DemonstrationSaveButton.Select()
                            .BusinessLogic.DemonstrationSaveButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.ServiceSaveButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Service" Then
                            .Fields.ServiceSaveButton.Select()
                            .BusinessLogic.ServiceSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F11 Then
                        'key shortcuts okay for hide or disabled buttons.
                        If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
                        ' Mirrors the F12 branch for the cancel buttons: focus moves, but nothing
                        ' is cancelled and permissions are not checked.
                        If .Fields.Tabs.SelectedTab = "Machine" Then _cfg.Fields.MachineCancelButton.Select()
                        If .Fields.Tabs.SelectedTab = "JobPmService" Then _cfg.Fields.JobPmServiceCancelButton.Select()
                        If .Fields.Tabs.SelectedTab = "Installation" Then _cfg.Fields.InstallationCancelButton.Select()
                        If .Fields.Tabs.SelectedTab = "Demonstration" Then _cfg.Fields.DemonstrationCancelButton.Select()
                        If .Fields.Tabs.SelectedTab = "Service" Then _cfg.Fields.ServiceCancelButton.Select()
                        Exit Sub
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        'run code if visible/enabled and in correct tabpage.
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                            .Fields.MainCancelButton.Select()
                            ' Every tab's cancel button goes to the single CancelButton_Click,
                            ' whereas save uses a separate handler for each tab.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.MachineCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Machine" Then
                            .Fields.MachineCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.JobPmServiceCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "JobPmService" Then
                            .Fields.JobPmServiceCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.InstallationCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Installation" Then
                            .Fields.InstallationCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.DemonstrationCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Demonstration" Then
                            .Fields.DemonstrationCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        If .Fields.ServiceCancelButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Service" Then
                            .Fields.ServiceCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                End With
            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                ' A ScreenDataException passes its error type, message, parameter text and user
                ' message on to the abort request.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any other exception is recorded as an unhandled screen exception, and the
                ' exception object itself is passed on.
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                ' Runs even when nothing was thrown, so an abort flag set inside a save or cancel
                ' handler called above is also reported here as a critical error.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#Region " Refresh Root Parents "

        ''' <summary>
        ''' The optional sender and e let this be wired as an event handler and also called directly
        ''' with no arguments.
        ''' </summary>
        Public Sub RefreshGrids_MainTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
            'ensure init
            If Not _cfg.Fields.TimesheetSummaryGrid.IsInitialised Then _cfg.Fields.TimesheetSummaryGrid.Initialise()
            'ensure state
            _cfg.BusinessLogic.RefreshState_TimesheetSummaryGrid()
            'refresh
            If Not _cfg.IsInitialised OrElse _cfg.Fields.TimesheetSummaryGrid.IsDirty OrElse Not TimesheetSummaryGrid_DATA.IsValid Then
                ' Data reloads on first load, when the grid is dirty, or when the cached data is
                ' invalid. Example: screen initialised, grid clean and TimesheetSummaryGrid_DATA
                ' valid means no reload, although the button state above is still recomputed.
                _cfg.DataBinder.Refresh_TimesheetSummaryGrid()
                'set state
                _cfg.Fields.TimesheetSummaryGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Unlike the other tabs, this grid depends on tab filters and is either reloaded or
        ''' cleared and hidden according to them.
        ''' </summary>
        Public Sub RefreshGrids_JobPmServiceTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
            'exclusion
            If _cfg.IsScreenTabFilterRefreshInProgress Then Exit Sub
            ' Returns early while a filter refresh is running or filter events are still tallied,
            ' so the grid is not touched in the middle of a filter change.
            If _cfg.TabFilterEventTally.HasEvents Then Exit Sub
            'refresh
            If _cfg.DataBinder.JobPmServiceTabFilters_IsValid Then
                'ensure init
                If Not _cfg.Fields.JobPmServiceGrid.IsInitialised Then _cfg.Fields.JobPmServiceGrid.Initialise()
                'ensure state
                _cfg.BusinessLogic.RefreshState_JobPmServiceGrid()
                'refresh
                If Not _cfg.IsInitialised OrElse _cfg.Fields.JobPmServiceGrid.IsDirty OrElse Not JobPmServiceGrid_DATA.IsValid Then
                    ' The reload also sets the dependency permission back to Enabled, which
                    ' reverses the Hidden set when filters were invalid.
                    _cfg.DataBinder.Refresh_JobPmServiceGrid()
                    'set state
                    _cfg.Fields.JobPmServiceGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
                End If
            Else
                ' Invalid filters empty the grid and hide it; it stays hidden until a later call
                ' with valid filters reaches the reload branch.
                _cfg.Fields.JobPmServiceGrid.Clear()
                _cfg.Fields.JobPmServiceGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
            End If
        End Sub

        ''' <summary>
        ''' Refreshes three grids one after another with the same init, state and reload steps; each
        ''' grid's reload test is independent of the others.
        ''' </summary>
        Public Sub RefreshGrids_InstallationTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
            'ensure init
            If Not _cfg.Fields.JobCheckList_ItemsCheckedGrid.IsInitialised Then _cfg.Fields.JobCheckList_ItemsCheckedGrid.Initialise()
            'ensure state
            _cfg.BusinessLogic.RefreshState_JobCheckList_ItemsCheckedGrid()
            'refresh
            If Not _cfg.IsInitialised OrElse _cfg.Fields.JobCheckList_ItemsCheckedGrid.IsDirty OrElse Not JobCheckList_ItemsCheckedGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_JobCheckList_ItemsCheckedGrid()
                'set state
                _cfg.Fields.JobCheckList_ItemsCheckedGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If
            'ensure init
            If Not _cfg.Fields.MachineInstallation_LatheGrid.IsInitialised Then _cfg.Fields.MachineInstallation_LatheGrid.Initialise()
            'ensure state
            _cfg.BusinessLogic.RefreshState_MachineInstallation_LatheGrid()
            'refresh
            If Not _cfg.IsInitialised OrElse _cfg.Fields.MachineInstallation_LatheGrid.IsDirty OrElse Not MachineInstallation_LatheGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_MachineInstallation_LatheGrid()
                'set state
                _cfg.Fields.MachineInstallation_LatheGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If
            'ensure init
            If Not _cfg.Fields.MachineInstallation_MachiningCentreGrid.IsInitialised Then _cfg.Fields.MachineInstallation_MachiningCentreGrid.Initialise()
            'ensure state
            _cfg.BusinessLogic.RefreshState_MachineInstallation_MachiningCentreGrid()
            'refresh
            If Not _cfg.IsInitialised OrElse _cfg.Fields.MachineInstallation_MachiningCentreGrid.IsDirty OrElse Not MachineInstallation_MachiningCentreGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_MachineInstallation_MachiningCentreGrid()
                'set state
                _cfg.Fields.MachineInstallation_MachiningCentreGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Same three-grid pattern as the installation tab, covering demo items, demonstrated
        ''' checklist items and operators.
        ''' </summary>
        Public Sub RefreshGrids_DemonstrationTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
            'ensure init
            If Not _cfg.Fields.AdditionalDemoItemGrid.IsInitialised Then _cfg.Fields.AdditionalDemoItemGrid.Initialise()
            'ensure state
            _cfg.BusinessLogic.RefreshState_AdditionalDemoItemGrid()
            'refresh
            If Not _cfg.IsInitialised OrElse _cfg.Fields.AdditionalDemoItemGrid.IsDirty OrElse Not AdditionalDemoItemGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_AdditionalDemoItemGrid()
                'set state
                _cfg.Fields.AdditionalDemoItemGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If
            'ensure init
            If Not _cfg.Fields.JobCheckList_ItemsDemonstratedGrid.IsInitialised Then _cfg.Fields.JobCheckList_ItemsDemonstratedGrid.Initialise()
            'ensure state
            _cfg.BusinessLogic.RefreshState_JobCheckList_ItemsDemonstratedGrid()
            'refresh
            If Not _cfg.IsInitialised OrElse _cfg.Fields.JobCheckList_ItemsDemonstratedGrid.IsDirty OrElse Not JobCheckList_ItemsDemonstratedGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_JobCheckList_ItemsDemonstratedGrid()
                'set state
                _cfg.Fields.JobCheckList_ItemsDemonstratedGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If
            'ensure init
            If Not _cfg.Fields.JobOperatorGrid.IsInitialised Then _cfg.Fields.JobOperatorGrid.Initialise()
            'ensure state
            _cfg.BusinessLogic.RefreshState_JobOperatorGrid()
            'refresh
            If Not _cfg.IsInitialised OrElse _cfg.Fields.JobOperatorGrid.IsDirty OrElse Not JobOperatorGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_JobOperatorGrid()
                'set state
                _cfg.Fields.JobOperatorGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Single-grid refresh with no filter exclusion, in the same form as the main tab.
        ''' </summary>
        Public Sub RefreshGrids_MachineIssueTab(Optional ByVal sender As System.Object = Nothing, Optional ByVal e As System.EventArgs = Nothing)
            'ensure init
            If Not _cfg.Fields.MachineIssueGrid.IsInitialised Then _cfg.Fields.MachineIssueGrid.Initialise()
            'ensure state
            _cfg.BusinessLogic.RefreshState_MachineIssueGrid()
            'refresh
            If Not _cfg.IsInitialised OrElse _cfg.Fields.MachineIssueGrid.IsDirty OrElse Not MachineIssueGrid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_MachineIssueGrid()
                'set state
                _cfg.Fields.MachineIssueGrid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            End If
        End Sub

#End Region

#Region " Refresh State Child "

        ''' <summary>
        ''' Recomputes permissions for the timesheet grid's Add and Delete buttons from a freshly
        ''' fetched State. The order reset, then set Hidden, then apply lets earlier Hidden settings
        ''' be cleared when the job reopens.
        ''' </summary>
        Public Sub RefreshState_TimesheetSummaryGrid()
            Try
                With _cfg.fields

                    'get new current state
                    Dim newCurrentState As State = GetState()

                    'control state
                    .TimesheetSummaryGrid.ControlPermissions.ResetState()

                    'sub control state
                    .TimesheetSummaryGrid_Columns.AddTimesheetButton.ControlPermissions.ResetState()
                    ' Resetting first means a button hidden on an earlier pass becomes visible
                    ' again once JobStatusID_Closed is False.
                    .TimesheetSummaryGrid_Columns.DeleteButton.ControlPermissions.ResetState()

                    'hide
                    If newCurrentState.JobStatusID_Closed Then .TimesheetSummaryGrid_Columns.AddTimesheetButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
                    ' Example: a closed job hides both AddTimesheet and Delete; an open job leaves
                    ' both at their reset permission.
                    If newCurrentState.JobStatusID_Closed Then .TimesheetSummaryGrid_Columns.DeleteButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden

                    'child control state
                    .TimesheetSummaryGrid_Columns.AddTimesheetButton.ControlPermissions.ApplyPermissionType()
                    ' The state permissions take effect only when applied, so this has to come
                    ' after both Hidden assignments.
                    .TimesheetSummaryGrid_Columns.DeleteButton.ControlPermissions.ApplyPermissionType()


                End With
            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                ' Converts a data exception raised while building state into an abort request
                ' carrying its details.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                ' Any other failure is recorded as an unhandled screen exception, with the
                ' exception object passed on.
                _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    ' Reports the abort as a critical screen error whenever the flag is set,
                    ' whether it was set here or earlier.
                    MainForm.ScreenCriticalError(_cfg, Nothing)
                End If
            End Try
        End Sub

#End Region

#End Region

    End Class

End Namespace
