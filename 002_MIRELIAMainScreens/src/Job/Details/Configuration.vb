' Drives the service call details screen: it creates the Fields, CustomMethods, DataBinder,
' BusinessLogic, Controller and View helpers, each handed this object, and answers the framework's
' lifecycle calls through them. Initialise builds the helpers and resets the flags, ShowScreen
' empties every cache and grid, and Refresh rebinds controls and then refreshes only the selected
' tab's filters, grids and permissions. The flags IsInitialised, JobPmServiceTab_IsInitialised and
' ServiceTab_IsInitialised are shared across these calls and decide how much work Refresh repeats.
' Any exception in Initialise or Refresh sets abort-and-close and is reported to MainForm as a
' critical screen error.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports Telerik.WinControls.UI.Data
Imports CloudStreet.WinForms.Controls.TextBoxes
Namespace Job.Details
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region " Private Variables "
        ''' <summary>
        ''' Helper objects created once, on the first Initialise. Later Initialise calls reuse them,
        ''' so a screen instance keeps the same helpers for its lifetime.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods
#End Region



#Region " Properties "
        Public Property IsInitialised As Boolean = False
        Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
        ''' <summary>
        ''' Per-tab flags that let Refresh skip rebuilding a tab's filters once they have been built
        ''' and still pass their validity check. Initialise resets them to False.
        ''' </summary>
        Public Property JobPmServiceTab_IsInitialised As Boolean = False
        Public Property ServiceTab_IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Holds the last result returned by CustomMethods. Refresh turns a result that has a
        ''' message into a ScreenDataException, which aborts the screen.
        ''' </summary>
        Friend Property CustomMethodResult As Common.Structures.ICustomMethodResult
        ''' <summary>
        ''' Looks up the content panel inside the screen window on every access rather than caching
        ''' it. The property has no declared type, so members such as ActiveControl and
        ''' SelectNextControl are bound at run time.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL)
            End Get
        End Property
        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property
        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property
        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property
        ''' <summary>
        ''' True only when the focused control inside the content panel is named exactly
        ''' "CancelButton". The test is by name, not by reference.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property
        Friend ReadOnly Property CustomMethods As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property
#End Region

#Region " Overridden Screen Methods "
        ''' <summary>
        ''' Resets the screen for the given spawn parameters. The three initialised flags are
        ''' cleared so that the next Refresh does a full rebind, PostInitialise and filter build.
        ''' </summary>
        Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters

            IsInitialised = False
            JobPmServiceTab_IsInitialised = False
            ServiceTab_IsInitialised = False
            ' Runs before the Try, so the IsAbortAndClose test in the Finally block reflects only
            ' failures raised by this call.
            ClearAbortAndClose()
            ScreenTitle = "Service Call Details"
            Try
                ' Fields is created before the other helpers, and the View is created last. Each
                ' Nothing check means a second Initialise on the same instance keeps the existing
                ' objects.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
                ' Custom initialisation runs before the default tab is selected and before the
                ' View is initialised.
                _customMethods.Initialise()
                Me.Fields.Tabs.SelectDefaultTab(True)
                _view.Initialise()
            Catch ex As ScreenDataException
                ' A ScreenDataException carries its own error type and user message. Any other
                ' exception is passed through with the fixed code 19.
                SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(19, , ex)

            Finally
                If IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me, , "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Job\Job.Details\Configuration.vb", "Initialise")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Applies the configured permission type to every data control together with its label, to
        ''' the action buttons, to each tab with its save button, and to the two tab filter combo
        ''' boxes. A control added to Fields gets no permission handling unless it is also listed
        ''' here.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields
                .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ClientOrderNumberTextBox.ControlPermissions.ApplyPermissionType()
                .ClientOrderNumberTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CreatedDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .CreatedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .FullJobNumberTextBox.ControlPermissions.ApplyPermissionType()
                .FullJobNumberTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsRepairCheckBox.ControlPermissions.ApplyPermissionType()
                .IsRepairCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsSoftwareUpgradeCheckBox.ControlPermissions.ApplyPermissionType()
                .IsSoftwareUpgradeCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsWarrantyCheckBox.ControlPermissions.ApplyPermissionType()
                .IsWarrantyCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .JobCreatedByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
                .JobCreatedByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .JobDateDatePicker.ControlPermissions.ApplyPermissionType()
                .JobDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .JobStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .JobStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .JobTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .JobTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MachineControlSystemNameTextBox.ControlPermissions.ApplyPermissionType()
                .MachineControlSystemNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MachineFullNameTextBox.ControlPermissions.ApplyPermissionType()
                .MachineFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .COANoTextBox.ControlPermissions.ApplyPermissionType()
                .COANoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LadderTextBox.ControlPermissions.ApplyPermissionType()
                .LadderTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainASoftwareTextBox.ControlPermissions.ApplyPermissionType()
                .MainASoftwareTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainBSoftwareTextBox.ControlPermissions.ApplyPermissionType()
                .MainBSoftwareTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NCControlUnitTextBox.ControlPermissions.ApplyPermissionType()
                .NCControlUnitTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NCModelTextBox.ControlPermissions.ApplyPermissionType()
                .NCModelTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NCSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .NCSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .OEMNoTextBox.ControlPermissions.ApplyPermissionType()
                .OEMNoTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsCompleteCheckBox.ControlPermissions.ApplyPermissionType()
                .IsCompleteCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .AcceptanceEngineerTextBox.ControlPermissions.ApplyPermissionType()
                .AcceptanceEngineerTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CustomerRemarksTextBox.ControlPermissions.ApplyPermissionType()
                .CustomerRemarksTextBox_Label.ControlPermissions.ApplyPermissionType()
                .EngineerRemarksTextBox.ControlPermissions.ApplyPermissionType()
                .EngineerRemarksTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsMachineFullyOperationalCheckBox.ControlPermissions.ApplyPermissionType()
                .IsMachineFullyOperationalCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsSafetyFunctionsOperationalCheckBox.ControlPermissions.ApplyPermissionType()
                .IsSafetyFunctionsOperationalCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .ReportIssueDateDatePicker.ControlPermissions.ApplyPermissionType()
                .ReportIssueDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .AcceptanceCustomerContactIDComboBox.ControlPermissions.ApplyPermissionType()
                .AcceptanceCustomerContactIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .CloseJobButton.ControlPermissions.ApplyPermissionType()
                .Main_ViewTimesheetButton.ControlPermissions.ApplyPermissionType()
                .Main_AddJobEngineerButton.ControlPermissions.ApplyPermissionType()
                .MachineIssue_AddIssueAction_AddButton.ControlPermissions.ApplyPermissionType()
                .Service_JobCompleteButton.ControlPermissions.ApplyPermissionType()
                .Service_IssueReportButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

                .MachineTab.ControlPermissions.ApplyPermissionType()
                .MachineSaveButton.ControlPermissions.ApplyPermissionType()

                .JobPmServiceTab.ControlPermissions.ApplyPermissionType()
                .JobPmServiceSaveButton.ControlPermissions.ApplyPermissionType()

                .InstallationTab.ControlPermissions.ApplyPermissionType()
                .InstallationSaveButton.ControlPermissions.ApplyPermissionType()

                .DemonstrationTab.ControlPermissions.ApplyPermissionType()
                .DemonstrationSaveButton.ControlPermissions.ApplyPermissionType()

                .MachineIssueTab.ControlPermissions.ApplyPermissionType()

                .ServiceTab.ControlPermissions.ApplyPermissionType()
                .ServiceSaveButton.ControlPermissions.ApplyPermissionType()

                .JobPmService_PMSectionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                .Service_JobEngineerIDFilterComboBox.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        ''' <summary>
        ''' Prepares a freshly shown screen. It drops every cached item and clears every grid and
        ''' filter selection, then calls Refresh while IsInitialised is still False from Initialise,
        ''' so Refresh does a full control rebind and PostInitialise. IsInitialised only becomes
        ''' True after the initial values are set.
        ''' </summary>
        Public Overrides Sub ShowScreen()

            With Me.Fields

                .Tabs.SuspendDrawing()
                ' The suppress-events switch stays on only while the caches and filter selections
                ' are cleared. It is turned off before Refresh, so the rebinding in Refresh runs
                ' with it off.
                WFSV.IsSuppressEvents = True

                SCREENDATA.CacheItem = Nothing
                TAB_JOBPMSERVICE_FILTER_DATA.PMSectionID_CACHEITEM = Nothing
                .JobPmService_PMSectionIDFilterComboBox.SelectedValue = Nothing
                TAB_SERVICE_FILTER_DATA.JobEngineerID_CACHEITEM = Nothing
                .Service_JobEngineerIDFilterComboBox.SelectedValue = Nothing
                SCREENDATA.AcceptanceCustomerContactIDComboBox_CACHEITEM = Nothing

                ' Each grid's cached item is set to Nothing together with clearing the grid
                ' itself, so cache and display are both empty before Refresh rebuilds them.
                TimesheetSummaryGrid_DATA.CacheItem = Nothing
                .TimesheetSummaryGrid.Clear()
                JobPmServiceGrid_DATA.CacheItem = Nothing
                JobPmServiceGrid_DATA.CheckAdjustActionTypeID_CACHEITEM = Nothing
                JobPmServiceGrid_DATA.CleanActionTypeID_CACHEITEM = Nothing
                JobPmServiceGrid_DATA.ReplaceActionTypeID_CACHEITEM = Nothing
                JobPmServiceGrid_DATA.FurtherActionTypeID_CACHEITEM = Nothing
                .JobPmServiceGrid.Clear()
                JobCheckList_ItemsCheckedGrid_DATA.CacheItem = Nothing
                .JobCheckList_ItemsCheckedGrid.Clear()
                MachineInstallation_LatheGrid_DATA.CacheItem = Nothing
                .MachineInstallation_LatheGrid.Clear()
                MachineInstallation_MachiningCentreGrid_DATA.CacheItem = Nothing
                .MachineInstallation_MachiningCentreGrid.Clear()
                AdditionalDemoItemGrid_DATA.CacheItem = Nothing
                .AdditionalDemoItemGrid.Clear()
                JobCheckList_ItemsDemonstratedGrid_DATA.CacheItem = Nothing
                .JobCheckList_ItemsDemonstratedGrid.Clear()
                JobOperatorGrid_DATA.CacheItem = Nothing
                .JobOperatorGrid.Clear()
                MachineIssueGrid_DATA.CacheItem = Nothing
                .MachineIssueGrid.Clear()

                WFSV.IsSuppressEvents = False

                Me.Refresh()
                ' Runs after Refresh, so the initial values are captured from the controls as
                ' Refresh has just bound them.
                DataBinder.SetControlInitialValues()

            End With

            IsInitialised = True

        End Sub

        ''' <summary>
        ''' Rebinds the screen and then updates only the currently selected tab. Drawing of the tabs
        ''' is suspended for the whole run and resumed in Finally, whether or not an error occurs.
        ''' </summary>
        Public Overrides Sub Refresh()

            Try
                Me.Fields.Tabs.SuspendDrawing()
                ' Controls are rebound unless the screen is initialised, clean and valid. Example:
                ' initialised with no edits and valid data skips the rebind. Initialised but dirty
                ' gives Not(True AndAlso False) = True, so the rebind happens. Invalid screen data
                ' forces a rebind in every case.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True

                ' The caption is reset first and only changed to the re-open text when the job is
                ' closed, so it never keeps a stale caption from an earlier refresh.
                Me.Fields.CloseJobButton.Caption = "Close Service Call"
                If Me.Fields.IsJobClosed Then
                    Me.Fields.CloseJobButton.Caption = "&Re-open Service Call"
                End If

                Me.Fields.Service_JobCompleteButton.Caption = "Complete"
                If Me.Fields.IsNotComplete Then
                    Me.Fields.Service_JobCompleteButton.Caption = "Complete"
                End If
                ' A ticked complete check box overrides the caption set above, so the button
                ' offers to undo completion.
                If Me.Fields.IsCompleteCheckBox.IsChecked Then
                    Me.Fields.Service_JobCompleteButton.Caption = "Un-Complete"
                End If

                ' PostInitialise runs only on a refresh before IsInitialised is set, which in
                ' practice is the Refresh called from ShowScreen.
                If Not IsInitialised Then
                    CustomMethodResult = _customMethods.PostInitialise()
                    If CustomMethodResult.HasMessage Then Throw New ScreenDataException(CustomMethodResult)
                End If

                ' Tabs are matched by their name string. The Machine tab refreshes permissions
                ' only, the MachineIssue tab refreshes grids only, and the Service tab refreshes
                ' no grids here.
                Select Case Me.Fields.Tabs.SelectedTab
                    Case "Main"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_MainTab()
                        End If

                        _businessLogic.Main_RefreshControlPermissions()

                    Case "Machine"
                        _businessLogic.Machine_RefreshControlPermissions()
                    Case "JobPmService"
                        ' The flag is True only while the tab's filters are being rebuilt. It is
                        ' lowered in line rather than in Finally, so an exception during the
                        ' filter rebuild leaves it True.
                        IsScreenTabFilterRefreshInProgress = True
                        ' Filters are rebuilt on the first visit to the tab, or whenever the
                        ' stored filter data no longer validates against the current Fields.
                        ' Otherwise the user's filter selection is kept.
                        If Not (JobPmServiceTab_IsInitialised AndAlso TAB_JOBPMSERVICE_FILTER_DATA.IsValid(Me.Fields)) Then
                            _dataBinder.RefreshTabFilters_JobPmServiceTab()
                        End If
                        IsScreenTabFilterRefreshInProgress = False

                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_JobPmServiceTab()
                        End If

                        _businessLogic.JobPmService_RefreshControlPermissions()

                        ' Set only after the grids and permissions succeed, so a failed first
                        ' visit rebuilds the filters again on the next refresh.
                        JobPmServiceTab_IsInitialised = True

                    Case "Installation"

                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_InstallationTab()
                        End If

                        _businessLogic.Installation_RefreshControlPermissions()

                    Case "Demonstration"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_DemonstrationTab()
                        End If

                        _businessLogic.Demonstration_RefreshControlPermissions()

                    Case "MachineIssue"
                        If IsContentShowing Then
                            _businessLogic.RefreshGrids_MachineIssueTab()
                        End If

                    Case "Service"

                        IsScreenTabFilterRefreshInProgress = True
                        If Not (ServiceTab_IsInitialised AndAlso TAB_SERVICE_FILTER_DATA.IsValid(Me.Fields)) Then
                            _dataBinder.RefreshTabFilters_ServiceTab()
                        End If

                        ' Unlike the main filters, the child filters of the Service tab are
                        ' rebuilt on every refresh of that tab.
                        _dataBinder.RefreshTabDataChildFilters_ServiceTab()


                        IsScreenTabFilterRefreshInProgress = False


                        _businessLogic.Service_RefreshControlPermissions()

                        ServiceTab_IsInitialised = True
                End Select

                ' The subtitle, state, focus, tab counts and traffic light are refreshed after the
                ' tab work, whichever tab is selected.
                Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState()

                SelectInitialControl()

                _businessLogic.ApplyTabCount()
                _businessLogic.ApplyTrafficLight()

                ' The menu counts are refreshed only when that application setting is on.
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(19, , ex)

            Finally
                ' On abort, the dirty flag is cleared and the Main tab permissions are reapplied
                ' before the critical error is reported.
                Me.Fields.Tabs.ResumeDrawing()
                If IsAbortAndClose Then
                    Me.DataBinder.IsDirty = False
                    Me.BusinessLogic.Main_RefreshControlPermissions()
                    MainForm.ScreenCriticalError(Me, , "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Job\Job.Details\Configuration.vb", "Refresh")
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Depends on Initialise having created the View; before that the field is Nothing.
        ''' </summary>
        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

        ''' <summary>
        ''' Key handling is delegated entirely to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' Guards allow tab navigation to be requested before Initialise has built Fields, in
            ' which case nothing happens.
            If Not (Me.Fields Is Nothing) AndAlso Not (Me.Fields.Tabs Is Nothing) Then
                Me.Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Not (Me.Fields Is Nothing) AndAlso Not (Me.Fields.Tabs Is Nothing) Then
                Me.Fields.Tabs.SelectPrevious()
            End If
        End Sub

        ''' <summary>
        ''' A configured initial control gets both Focus and Select. Otherwise focus goes to the
        ''' first tab-stop control in the content panel.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not (Me.InitialControl Is Nothing) Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        ''' <summary>
        ''' Moves among tab-stop controls inside the content panel, including nested containers. It
        ''' wraps from the last control to the first and the reverse.
        ''' </summary>
        Friend Sub SelectNextControl(ByVal currentControl As Control,
                                      ByVal isForward As Boolean)

            Screen.SelectNextControl(ctl:=currentControl,
                                            forward:=isForward,
                                            tabStopOnly:=True,
                                            nested:=True,
                                            wrap:=True)
        End Sub

        Friend Sub SelectFirstControl()

            ' Passing the panel itself as the starting control makes the search pick the first
            ' tab-stop child in tab order.
            Screen.SelectNextControl(ctl:=Screen,
                                            forward:=True,
                                            tabStopOnly:=True,
                                            nested:=True,
                                            wrap:=True)
            ' Only a NonMaskedTextBox that receives focus this way has its selection reset. Other
            ' control types keep their selection.
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then
                CType(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class
End Namespace
