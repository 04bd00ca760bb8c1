' Configures the machine details screen for the CloudStreet screen framework by overriding its
' lifecycle methods. Initialise creates the Fields, DataBinder, BusinessLogic, Controller and View
' helpers, each given this instance, and builds the panels. ShowScreen then clears the dropdown
' caches, calls Refresh and applies the initial control values before marking the screen
' initialised. Refresh rebinds controls only when needed, updates permissions, the subtitle, state
' and focus. A failure caught in Initialise or Refresh becomes an abort-and-close state that ends
' in MainForm.ScreenCriticalError, while key presses and tab navigation are passed on to
' BusinessLogic and the tab set.
Imports CloudStreet.WinForms.Constants.View
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Machine.Details

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region "Fields"
        ''' <summary>
        ''' Helper objects are created lazily by Initialise and kept across later Initialise calls,
        ''' so the screen reuses one set of helpers and one set of event handlers.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder

        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

        Public Sub New()
            ' Default initialisation
            IsInitialised = False
        End Sub

#Region "Properties"
        ''' <summary>
        ''' False from construction and from each Initialise until ShowScreen completes; while
        ''' False, Refresh always rebinds the controls from the screen data.
        ''' </summary>
        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As SpawnParameters
#End Region

#Region "Calculated Properties"

        ''' <summary>
        ''' The content panel is looked up by its id on every access; focus and navigation below all
        ''' work inside this panel.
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
        ''' CancelButton; a focused control with any other name gives False.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region "Implementation of Base.Configuration Abstract Methods"

        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' Resetting here makes the next ShowScreen call go through a full rebind in Refresh.
            IsInitialised = False

            ' Clear abort state
            ClearAbortAndClose()

            ' Set Screen title
            ScreenTitle = "Machine Details"

            Try

                ' Instantiate only once
                If _fields Is Nothing Then _fields = New Fields(Me)
                ' Controller's constructor reads Fields and BusinessLogic to attach its handlers,
                ' so both must exist before it is built. The Nothing checks stop a repeated
                ' Initialise from creating new helpers and attaching the same handlers a second
                ' time.
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                ' The default tab is chosen before the view builds its panels.
                Fields.Tabs.SelectDefaultTab(True)

                ' Create panels
                _view.Initialise()

            Catch ex As ScreenDataException
                ' The error type, parameter text and user message carried by the exception are
                ' passed through; the skipped argument keeps its default.
                SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)

            Finally

                ' Ensure that any failed initialisation ALWAYS results in a critical error.
                If IsAbortAndClose Then
                    ' Finally runs after either catch, so an abort state set by any failure above
                    ' leads to the critical error path. Clearing the abort state at the start of
                    ' Initialise keeps an abort left over from an earlier run from triggering it.
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        ''' <summary>
        ''' Permission types are applied to each field together with its label, the supplier
        ''' selector also to its button, then to the action buttons, the main tab and the save
        ''' button.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .COANoTextBox.ControlPermissions.ApplyPermissionType()
                .COANoTextBox_Label.ControlPermissions.ApplyPermissionType()

                .DefaultEngineerUIDComboBox.ControlPermissions.ApplyPermissionType()
                .DefaultEngineerUIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .InstallationDateTextBox.ControlPermissions.ApplyPermissionType()
                .InstallationDateTextBox_Label.ControlPermissions.ApplyPermissionType()

                .InstallationPackTextBox.ControlPermissions.ApplyPermissionType()
                .InstallationPackTextBox_Label.ControlPermissions.ApplyPermissionType()

                .InstallationPackSentDateDatePicker.ControlPermissions.ApplyPermissionType()
                .InstallationPackSentDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

                .LadderTextBox.ControlPermissions.ApplyPermissionType()
                .LadderTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MachineControlSystemIDComboBox.ControlPermissions.ApplyPermissionType()
                .MachineControlSystemIDComboBox_Label.ControlPermissions.ApplyPermissionType()

                .MachineModelNumberTextBox.ControlPermissions.ApplyPermissionType()
                .MachineModelNumberTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MachineRangeNameTextBox.ControlPermissions.ApplyPermissionType()
                .MachineRangeNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MainASoftwareTextBox.ControlPermissions.ApplyPermissionType()
                .MainASoftwareTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MainBSoftwareTextBox.ControlPermissions.ApplyPermissionType()
                .MainBSoftwareTextBox_Label.ControlPermissions.ApplyPermissionType()

                .MazakPOTextBox.ControlPermissions.ApplyPermissionType()
                .MazakPOTextBox_Label.ControlPermissions.ApplyPermissionType()

                .NCControlUnitTextBox.ControlPermissions.ApplyPermissionType()
                .NCControlUnitTextBox_Label.ControlPermissions.ApplyPermissionType()

                .NCModelTextBox.ControlPermissions.ApplyPermissionType()
                .NCModelTextBox_Label.ControlPermissions.ApplyPermissionType()

                .NCSerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .NCSerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()

                .OEMNoTextBox.ControlPermissions.ApplyPermissionType()
                .OEMNoTextBox_Label.ControlPermissions.ApplyPermissionType()

                .OrderNoTextBox.ControlPermissions.ApplyPermissionType()
                .OrderNoTextBox_Label.ControlPermissions.ApplyPermissionType()

                .PreviousOwnerClientNameTextBox.ControlPermissions.ApplyPermissionType()
                .PreviousOwnerClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .SaleTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .SaleTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()

                .SerialNoTextBox.ControlPermissions.ApplyPermissionType()
                .SerialNoTextBox_Label.ControlPermissions.ApplyPermissionType()

                .SpecificationDetailsTextBox.ControlPermissions.ApplyPermissionType()
                .SpecificationDetailsTextBox_Label.ControlPermissions.ApplyPermissionType()

                .SupplierIDSelector.ControlPermissions.ApplyPermissionType()
                .SupplierIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()

                .TransferDateTextBox.ControlPermissions.ApplyPermissionType()
                .TransferDateTextBox_Label.ControlPermissions.ApplyPermissionType()

                .WarrantyEndDateDatePicker.ControlPermissions.ApplyPermissionType()
                .WarrantyEndDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

                .WarrantyPeriodTextBox.ControlPermissions.ApplyPermissionType()
                .WarrantyPeriodTextBox_Label.ControlPermissions.ApplyPermissionType()

                .WarrantyStartDateDatePicker.ControlPermissions.ApplyPermissionType()
                .WarrantyStartDateDatePicker_Label.ControlPermissions.ApplyPermissionType()

                .ViewAncillaryEquipmentButton.ControlPermissions.ApplyPermissionType()
                .ViewSparePartButton.ControlPermissions.ApplyPermissionType()
                .ViewIssueButton.ControlPermissions.ApplyPermissionType()
                .ViewJobButton.ControlPermissions.ApplyPermissionType()

                .EditMachineButton.ControlPermissions.ApplyPermissionType()
                .ExportReportButton.ControlPermissions.ApplyPermissionType()
                .Main_EditSupplierButton.ControlPermissions.ApplyPermissionType()

                .MainTab.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

        Public Overrides Sub ShowScreen()

            ' Disable redraw until control values applied
            Fields.Tabs.SuspendDrawing()

            ' Reset cache for all dropdowns to allow rebinding with different database records
            WFSV.IsSuppressEvents = True
            ' The suppression flag is set while the cached dropdown items are cleared and reset
            ' before Refresh, so the following rebind works from empty caches for the current
            ' record.
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.DefaultEngineerUIDComboBox_CACHEITEM = Nothing
            SCREENDATA.MachineControlSystemIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False

            ' IsInitialised is still False here after Initialise, so this Refresh always calls
            ' RefreshControls.
            Refresh()

            ' Initial values are recorded only after the controls have been refreshed with the
            ' current data.
            DataBinder.SetControlInitialValues()

            ' Set last, so later Refresh calls can skip rebinding while the data is clean and
            ' valid.
            IsInitialised = True

        End Sub

        Public Overrides Sub Refresh()

            Try

                ' Disable redraw until control values applied
                Fields.Tabs.SuspendDrawing()

                ' Either refresh the control values, or apply local changes to the screen data
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
                    ' Runs when the screen is not initialised, the binder is dirty, or the screen
                    ' data is invalid. Example: after ShowScreen with IsInitialised True, IsDirty
                    ' False and IsValid True, the test is Not(True) OrElse False, so the rebind is
                    ' skipped.
                    _dataBinder.RefreshControls()
                End If

                IsContentShowing = True

                ' Permissions are recalculated only when the selected tab is named Main; any other
                ' tab name matches no case.
                Select Case Fields.Tabs.SelectedTab

                    Case "Main"

                        _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)

                End Select

                Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState()

                ' Set initial screen control focus
                SelectInitialControl()

                ' The main form's menu items are refreshed only when this setting is on.
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As ScreenDataException

                SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

            Catch ex As Exception

                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)

            Finally
                ' Placed in Finally so drawing resumes even after a caught exception.
                Fields.Tabs.ResumeDrawing()

                If IsAbortAndClose Then
                    ' On abort the dirty flag is cleared and the Main permissions recalculated
                    ' before the main form handles the critical error.
                    DataBinder.IsDirty = False
                    BusinessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)
                    MainForm.ScreenCriticalError(Me)
                End If

            End Try

        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            ' Key handling is left entirely to BusinessLogic.
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectNext()
            ' The guards make these calls do nothing while Fields or its tab set has not been
            ' created yet.
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

        Public Overrides Sub SelectInitialControl()

            ' Focus goes to InitialControl when one is set, otherwise to the first tab-stop
            ' control in the content panel.
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If

        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)

            ' Moves only between tab-stop controls, including those in nested containers, and
            ' wraps from the last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

        Friend Sub SelectFirstControl()

            ' Starting the search from the panel itself selects its first tab-stop control.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' This section overcomes a focus issue with masked controls
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                ' After selection, a NonMaskedTextBox that received focus has its selection reset.
                DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If

        End Sub

#End Region

    End Class

End Namespace
