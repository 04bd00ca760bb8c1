Imports CloudStreet.Reporting
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.DateRange
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Dialog
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Main.Screens.FileManagement
Imports System.Linq

Namespace Job.Details

    Partial Public Class BusinessLogic

#Region "Private member variables"

#End Region

#Region "Control permissions"

        ' Enable update of control permissions on models:
        '     Main

        Private _isModal_Main As Boolean

        ''' <summary>
        ''' Main tab refresh. Called with the kind of control being edited. gridName is not read
        ''' here. Menus, tabs and grid or entry controls change only when this tab's modal state
        ''' flips; Save and Cancel are recomputed on every call.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = UserInteractionType.Both, Optional ByVal gridName As String = Nothing)
            ' The tab counts as modal while the binder or the timesheet grid holds unsaved edits.
            ' Either one is enough to lock the rest of the screen.
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.TimesheetSummaryGrid.IsDirty Then
                isModal = True
            End If

            ' Prepare parameter values.

            Dim modelIsValid As Boolean = True

            ' Both checks always run, so modelIsValid is False if either the header fields or the
            ' grid rows fail.
            If Not Main_IsValid() Then
                modelIsValid = False
            End If

            If Not TimesheetSummaryGrid_IsValid() Then
                modelIsValid = False
            End If


            ' If current modal state has changed, update controls which can be interacted with.
            If isModal <> _isModal_Main Then
                ' _isModal_Main starts False. A refresh while nothing is dirty therefore leaves
                ' control permissions as they are and only sets Save and Cancel.
                _isModal_Main = isModal

                ' App.MainForm.IsModal is written by every tab's refresh, but only when that tab's
                ' own state flips.
                App.MainForm.IsModal = isModal

                Dim allowNonModalPermissionType As PermissionType
                Dim allowModalPermissionType As PermissionType

                ' While modal, navigation and entry controls get ReadOnly and action controls get
                ' Disabled. Leaving modal sets both to Enabled.
                If isModal Then
                    allowNonModalPermissionType = Security.PermissionType.ReadOnly
                    allowModalPermissionType = Security.PermissionType.Disabled
                Else
                    allowNonModalPermissionType = Security.PermissionType.Enabled
                    allowModalPermissionType = Security.PermissionType.Enabled
                End If

                ' Change security of controls on screen.
                App.MainForm.SetNonActiveWindows(allowNonModalPermissionType)
                ' The menus take the non-modal type, so they are ReadOnly while edits are
                ' pending, not Disabled.
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ' Set screen tab menus to be disabled when modal
                SetScreenTabModalPermissionType("Main", allowNonModalPermissionType)

                ' Action controls which should be denied when modal.
                _cfg.Fields.CloseJobButton.ControlPermissions.ModalPermissionType = allowModalPermissionType


                ' A grid edit locks the entry controls but leaves TimesheetSummaryGrid usable. An
                ' entry edit locks the grid. Both locks everything. Any other value changes
                ' neither group. The tab's refresh after a save or cancel passes no type, which
                ' is Both, so its flip back unlocks whatever an edit locked.
                If userInteractionType = UserInteractionType.Grid Then
                    ' Entry controls which should be disabled when modal
                    _cfg.Fields.ClientNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.ClientOrderNumberTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.CreatedDateTimeTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.FullJobNumberTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.IsRepairCheckBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.IsSoftwareUpgradeCheckBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.IsWarrantyCheckBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobCreatedByUserDisplayNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobDateDatePicker.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobStatusNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobTypeNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.MachineControlSystemNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.MachineFullNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.NotesTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ElseIf userInteractionType = UserInteractionType.Entry Then

                    ' Grids which should be disabled when modal
                    _cfg.Fields.TimesheetSummaryGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ElseIf userInteractionType = UserInteractionType.Both Then

                    ' Grids which should be disabled when modal
                    _cfg.Fields.TimesheetSummaryGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                    ' Entry controls which should be disabled when modal
                    _cfg.Fields.ClientNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.ClientOrderNumberTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.CreatedDateTimeTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.FullJobNumberTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.IsRepairCheckBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.IsSoftwareUpgradeCheckBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.IsWarrantyCheckBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobCreatedByUserDisplayNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobDateDatePicker.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobStatusNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobTypeNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.MachineControlSystemNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.MachineFullNameTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.NotesTextBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                End If

                ' Other controls on screens
                _cfg.Fields.Main_ViewTimesheetButton.ControlPermissions.ModalPermissionType = allowModalPermissionType
                _cfg.Fields.Main_AddJobEngineerButton.ControlPermissions.ModalPermissionType = allowModalPermissionType
                ' Unlike the two buttons above, AddTimesheetButton takes the non-modal type, so it
                ' is ReadOnly while modal, not Disabled.
                Fields.TimesheetSummaryGrid_Columns.AddTimesheetButton.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

            End If

            ' Update save / cancel button permission types.
            If Not isModal OrElse Not modelIsValid Then
                ' Save needs pending edits and valid data. For example, a dirty tab with valid
                ' data gets Enabled. A clean tab is Disabled even when valid, and a dirty tab
                ' with invalid data is also Disabled.
                _cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            Else
                _cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End If

            ' Cancel is allowed while edits are pending, or when JobID has no value (a job not yet
            ' saved), even with nothing dirty. For a saved job with no edits it is Disabled.
            If isModal OrElse Not _cfg.Fields.JobID.HasValue Then
                _cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                _cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Assign PermissionType values and update existing values
            ' in SecureEntities when grid data has been changed.
            _cfg.Fields.TimesheetSummaryGrid.ApplyPermissionType()


        End Sub

        ' Enable update of control permissions on models:
        '     Machine

        Private _isModal_Machine As Boolean

        ''' <summary>
        ''' Machine tab refresh. It has no grid, so only the binder's dirty state makes it modal.
        ''' userInteractionType and gridName are not read.
        ''' </summary>
        Public Sub Machine_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = UserInteractionType.Both, Optional ByVal gridName As String = Nothing)
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty


            ' Prepare parameter values.

            Dim modelIsValid As Boolean = True


            ' If current modal state has changed, update controls which can be interacted with.
            If isModal <> _isModal_Machine Then
                ' Only the navigation and CloseJobButton are switched here. No entry controls or
                ' grids on this tab are touched.
                _isModal_Machine = isModal

                App.MainForm.IsModal = isModal

                Dim allowNonModalPermissionType As PermissionType
                Dim allowModalPermissionType As PermissionType

                If isModal Then
                    allowNonModalPermissionType = Security.PermissionType.ReadOnly
                    allowModalPermissionType = Security.PermissionType.Disabled
                Else
                    allowNonModalPermissionType = Security.PermissionType.Enabled
                    allowModalPermissionType = Security.PermissionType.Enabled
                End If

                ' Change security of controls on screen.
                App.MainForm.SetNonActiveWindows(allowNonModalPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ' Set screen tab menus to be disabled when modal
                SetScreenTabModalPermissionType("Machine", allowNonModalPermissionType)


                ' Action controls which should be denied when modal.
                _cfg.Fields.CloseJobButton.ControlPermissions.ModalPermissionType = allowModalPermissionType


            End If

            ' Update save / cancel button permission types.
            If Not isModal OrElse Not modelIsValid Then
                ' modelIsValid is never set to False in this method, so Save here depends only on
                ' the binder being dirty.
                _cfg.Fields.MachineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            Else
                _cfg.Fields.MachineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End If

            If isModal OrElse Not _cfg.Fields.JobID.HasValue Then
                _cfg.Fields.MachineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                _cfg.Fields.MachineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If


        End Sub

        ' Enable update of control permissions on models:
        '     JobPmService

        Private _isModal_JobPmService As Boolean

        ''' <summary>
        ''' JobPmService tab refresh. The tab is modal when the binder or JobPmServiceGrid is dirty.
        ''' userInteractionType and gridName are not read.
        ''' </summary>
        Public Sub JobPmService_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = UserInteractionType.Both, Optional ByVal gridName As String = Nothing)
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.JobPmServiceGrid.IsDirty Then
                isModal = True
            End If

            ' Prepare parameter values.

            Dim modelIsValid As Boolean = True


            ' Only the grid's rows decide validity. No header-field check runs for this tab.
            If Not JobPmServiceGrid_IsValid() Then
                modelIsValid = False
            End If


            ' If current modal state has changed, update controls which can be interacted with.
            If isModal <> _isModal_JobPmService Then
                _isModal_JobPmService = isModal

                App.MainForm.IsModal = isModal

                Dim allowNonModalPermissionType As PermissionType
                Dim allowModalPermissionType As PermissionType

                If isModal Then
                    allowNonModalPermissionType = Security.PermissionType.ReadOnly
                    allowModalPermissionType = Security.PermissionType.Disabled
                Else
                    allowNonModalPermissionType = Security.PermissionType.Enabled
                    allowModalPermissionType = Security.PermissionType.Enabled
                End If

                ' Change security of controls on screen.
                App.MainForm.SetNonActiveWindows(allowNonModalPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ' Set screen tab menus to be disabled when modal
                SetScreenTabModalPermissionType("JobPmService", allowNonModalPermissionType)


                ' Entry controls which should be disabled when modal
                _cfg.Fields.JobPmService_PMSectionIDFilterComboBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ' Action controls which should be denied when modal.
                _cfg.Fields.CloseJobButton.ControlPermissions.ModalPermissionType = allowModalPermissionType

            End If

            ' Update save / cancel button permission types.
            If Not isModal OrElse Not modelIsValid Then
                _cfg.Fields.JobPmServiceSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            Else
                _cfg.Fields.JobPmServiceSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End If

            If isModal OrElse Not _cfg.Fields.JobID.HasValue Then
                _cfg.Fields.JobPmServiceCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                _cfg.Fields.JobPmServiceCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Assign PermissionType values and update existing values
            ' in SecureEntities when grid data has been changed.
            _cfg.Fields.JobPmServiceGrid.ApplyPermissionType()

        End Sub

        ' Enable update of control permissions on models:
        '     Installation

        Private _isModal_Installation As Boolean

        ''' <summary>
        ''' Installation tab refresh. Any one of its three grids being dirty, or the binder, makes
        ''' the tab modal.
        ''' </summary>
        Public Sub Installation_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = UserInteractionType.Both, Optional ByVal gridName As String = Nothing)
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.JobCheckList_ItemsCheckedGrid.IsDirty Then
                isModal = True
            End If
            If _cfg.Fields.MachineInstallation_LatheGrid.IsDirty Then
                isModal = True
            End If
            If _cfg.Fields.MachineInstallation_MachiningCentreGrid.IsDirty Then
                isModal = True
            End If

            ' Prepare parameter values.

            Dim modelIsValid As Boolean = True


            ' All three grid checks run, and any single failure denies Save.
            If Not JobCheckList_ItemsCheckedGrid_IsValid() Then
                modelIsValid = False
            End If
            If Not MachineInstallation_LatheGrid_IsValid() Then
                modelIsValid = False
            End If
            If Not MachineInstallation_MachiningCentreGrid_IsValid() Then
                modelIsValid = False
            End If


            ' If current modal state has changed, update controls which can be interacted with.
            If isModal <> _isModal_Installation Then
                _isModal_Installation = isModal

                App.MainForm.IsModal = isModal

                Dim allowNonModalPermissionType As PermissionType
                Dim allowModalPermissionType As PermissionType

                If isModal Then
                    allowNonModalPermissionType = Security.PermissionType.ReadOnly
                    allowModalPermissionType = Security.PermissionType.Disabled
                Else
                    allowNonModalPermissionType = Security.PermissionType.Enabled
                    allowModalPermissionType = Security.PermissionType.Enabled
                End If

                ' Change security of controls on screen.
                App.MainForm.SetNonActiveWindows(allowNonModalPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ' Set screen tab menus to be disabled when modal
                SetScreenTabModalPermissionType("Installation", allowNonModalPermissionType)


                ' Action controls which should be denied when modal.
                _cfg.Fields.CloseJobButton.ControlPermissions.ModalPermissionType = allowModalPermissionType

                ' For a grid edit, every Installation grid except the one named by gridName is
                ' locked. The names must match the literal strings in
                ' Installation_SetScreenGridModalPermissionType. A name that matches none locks
                ' all three, including the grid being edited.
                If userInteractionType = UserInteractionType.Grid Then

                    ' Grids which should be disabled when modal
                    Installation_SetScreenGridModalPermissionType(gridName, allowNonModalPermissionType)

                ElseIf userInteractionType = UserInteractionType.Entry Then

                    ' Grids which should be disabled when modal
                    _cfg.Fields.JobCheckList_ItemsCheckedGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.MachineInstallation_LatheGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.MachineInstallation_MachiningCentreGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ElseIf userInteractionType = UserInteractionType.Both Then

                    ' Grids which should be disabled when modal
                    _cfg.Fields.JobCheckList_ItemsCheckedGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.MachineInstallation_LatheGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.MachineInstallation_MachiningCentreGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                End If

            End If

            ' Update save / cancel button permission types.
            If Not isModal OrElse Not modelIsValid Then
                _cfg.Fields.InstallationSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            Else
                _cfg.Fields.InstallationSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End If

            If isModal OrElse Not _cfg.Fields.JobID.HasValue Then
                _cfg.Fields.InstallationCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                _cfg.Fields.InstallationCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Assign PermissionType values and update existing values
            ' in SecureEntities when grid data has been changed.
            _cfg.Fields.JobCheckList_ItemsCheckedGrid.ApplyPermissionType()
            ' ApplyPermissionType runs on every refresh, not only on a flip, so the grids pick up
            ' the values set above on each call.
            _cfg.Fields.MachineInstallation_LatheGrid.ApplyPermissionType()
            _cfg.Fields.MachineInstallation_MachiningCentreGrid.ApplyPermissionType()

        End Sub

        ' Enable update of control permissions on models:
        '     Demonstration

        Private _isModal_Demonstration As Boolean

        ''' <summary>
        ''' Demonstration tab refresh. It follows the same pattern as Installation, using
        ''' AdditionalDemoItemGrid, JobCheckList_ItemsDemonstratedGrid and JobOperatorGrid.
        ''' </summary>
        Public Sub Demonstration_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = UserInteractionType.Both, Optional ByVal gridName As String = Nothing)
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty

            If _cfg.Fields.AdditionalDemoItemGrid.IsDirty Then
                isModal = True
            End If
            If _cfg.Fields.JobCheckList_ItemsDemonstratedGrid.IsDirty Then
                isModal = True
            End If
            If _cfg.Fields.JobOperatorGrid.IsDirty Then
                isModal = True
            End If

            ' Prepare parameter values.

            Dim modelIsValid As Boolean = True


            ' Any single failing grid denies Save for the whole tab.
            If Not AdditionalDemoItemGrid_IsValid() Then
                modelIsValid = False
            End If
            If Not JobCheckList_ItemsDemonstratedGrid_IsValid() Then
                modelIsValid = False
            End If
            If Not JobOperatorGrid_IsValid() Then
                modelIsValid = False
            End If


            ' If current modal state has changed, update controls which can be interacted with.
            If isModal <> _isModal_Demonstration Then
                _isModal_Demonstration = isModal

                App.MainForm.IsModal = isModal

                Dim allowNonModalPermissionType As PermissionType
                Dim allowModalPermissionType As PermissionType

                If isModal Then
                    allowNonModalPermissionType = Security.PermissionType.ReadOnly
                    allowModalPermissionType = Security.PermissionType.Disabled
                Else
                    allowNonModalPermissionType = Security.PermissionType.Enabled
                    allowModalPermissionType = Security.PermissionType.Enabled
                End If

                ' Change security of controls on screen.
                App.MainForm.SetNonActiveWindows(allowNonModalPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ' Set screen tab menus to be disabled when modal
                SetScreenTabModalPermissionType("Demonstration", allowNonModalPermissionType)


                ' Action controls which should be denied when modal.
                _cfg.Fields.CloseJobButton.ControlPermissions.ModalPermissionType = allowModalPermissionType

                ' For a grid edit, the named grid stays usable and the other two are locked. The
                ' same literal-name rule applies as for Installation.
                If userInteractionType = UserInteractionType.Grid Then

                    ' Grids which should be disabled when modal
                    Demonstration_SetScreenGridModalPermissionType(gridName, allowNonModalPermissionType)

                ElseIf userInteractionType = UserInteractionType.Entry Then

                    ' Grids which should be disabled when modal
                    _cfg.Fields.AdditionalDemoItemGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobCheckList_ItemsDemonstratedGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobOperatorGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ElseIf userInteractionType = UserInteractionType.Both Then

                    ' Grids which should be disabled when modal
                    _cfg.Fields.AdditionalDemoItemGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobCheckList_ItemsDemonstratedGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                    _cfg.Fields.JobOperatorGrid.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                End If

            End If

            ' Update save / cancel button permission types.
            If Not isModal OrElse Not modelIsValid Then
                _cfg.Fields.DemonstrationSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            Else
                _cfg.Fields.DemonstrationSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End If

            If isModal OrElse Not _cfg.Fields.JobID.HasValue Then
                _cfg.Fields.DemonstrationCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                _cfg.Fields.DemonstrationCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            ' Assign PermissionType values and update existing values
            ' in SecureEntities when grid data has been changed.
            _cfg.Fields.AdditionalDemoItemGrid.ApplyPermissionType()
            _cfg.Fields.JobCheckList_ItemsDemonstratedGrid.ApplyPermissionType()
            _cfg.Fields.JobOperatorGrid.ApplyPermissionType()

        End Sub

        ' Enable update of control permissions on models:
        '     Service

        Private _isModal_Service As Boolean

        ''' <summary>
        ''' Service tab refresh. Only the binder makes it modal. userInteractionType and gridName
        ''' are not read.
        ''' </summary>
        Public Sub Service_RefreshControlPermissions(Optional ByVal userInteractionType As UserInteractionType = UserInteractionType.Both, Optional ByVal gridName As String = Nothing)
            Dim isModal As Boolean = _cfg.DataBinder.IsDirty


            ' Prepare parameter values.

            Dim modelIsValid As Boolean = True

            ' The tab is valid only once an engineer is chosen. See Service_IsValid.
            If Not Service_IsValid() Then
                modelIsValid = False
            End If


            ' If current modal state has changed, update controls which can be interacted with.
            If isModal <> _isModal_Service Then
                _isModal_Service = isModal

                App.MainForm.IsModal = isModal

                Dim allowNonModalPermissionType As PermissionType
                Dim allowModalPermissionType As PermissionType

                If isModal Then
                    allowNonModalPermissionType = Security.PermissionType.ReadOnly
                    allowModalPermissionType = Security.PermissionType.Disabled
                Else
                    allowNonModalPermissionType = Security.PermissionType.Enabled
                    allowModalPermissionType = Security.PermissionType.Enabled
                End If

                ' Change security of controls on screen.
                App.MainForm.SetNonActiveWindows(allowNonModalPermissionType)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = allowNonModalPermissionType

                ' Set screen tab menus to be disabled when modal
                SetScreenTabModalPermissionType("Service", allowNonModalPermissionType)


                ' Entry controls which should be disabled and action controls which should be denied when modal.
                _cfg.Fields.Service_JobEngineerIDFilterComboBox.ControlPermissions.ModalPermissionType = allowNonModalPermissionType
                ' Completing the job or issuing the report is Disabled while Service edits are
                ' unsaved. The engineer filter is set to ReadOnly instead.
                _cfg.Fields.CloseJobButton.ControlPermissions.ModalPermissionType = allowModalPermissionType
                _cfg.Fields.Service_JobCompleteButton.ControlPermissions.ModalPermissionType = allowModalPermissionType
                _cfg.Fields.Service_IssueReportButton.ControlPermissions.ModalPermissionType = allowModalPermissionType

            End If

            ' Update save / cancel button permission types.
            If Not isModal OrElse Not modelIsValid Then
                _cfg.Fields.ServiceSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            Else
                _cfg.Fields.ServiceSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            End If

            If isModal OrElse Not _cfg.Fields.JobID.HasValue Then
                _cfg.Fields.ServiceCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                _cfg.Fields.ServiceCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If


        End Sub

#End Region

#Region "Control permissions - custom logic"

        ''' <summary>
        ''' Sets every tab except the one being edited, so the active tab stays reachable while the
        ''' others are locked or released. excludeScreenTab must equal one of the literal names
        ''' below exactly. Any other value, including Nothing, sets all seven tabs.
        ''' </summary>
        Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)
            ' Set all screen tab controls except for the excluded tab.
            With _cfg.Fields
                If excludeScreenTab <> "Main" Then
                    .MainTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Machine" Then
                    .MachineTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "JobPmService" Then
                    .JobPmServiceTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Installation" Then
                    .InstallationTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Demonstration" Then
                    .DemonstrationTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "MachineIssue" Then
                    .MachineIssueTab.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenTab <> "Service" Then
                    .ServiceTab.ControlPermissions.ModalPermissionType = permissionType
                End If
            End With

        End Sub

        ''' <summary>
        ''' Sets every Installation grid except excludeScreenGrid. Comparison is by exact string. A
        ''' Nothing gridName compares as an empty string and so matches no grid, which means all
        ''' three are set.
        ''' </summary>
        Friend Sub Installation_SetScreenGridModalPermissionType(ByVal excludeScreenGrid As String, ByVal permissionType As PermissionType)
            ' Set all screen grids except for the previously selected grid.
            With _cfg.Fields
                If excludeScreenGrid <> "JobCheckList_ItemsCheckedGrid" Then
                    .JobCheckList_ItemsCheckedGrid.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenGrid <> "MachineInstallation_LatheGrid" Then
                    .MachineInstallation_LatheGrid.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenGrid <> "MachineInstallation_MachiningCentreGrid" Then
                    .MachineInstallation_MachiningCentreGrid.ControlPermissions.ModalPermissionType = permissionType
                End If
            End With

        End Sub

        ''' <summary>
        ''' Same rule as Installation_SetScreenGridModalPermissionType, but for the Demonstration
        ''' grids.
        ''' </summary>
        Friend Sub Demonstration_SetScreenGridModalPermissionType(ByVal excludeScreenGrid As String, ByVal permissionType As PermissionType)
            ' Set all screen grids except for the previously selected grid.
            With _cfg.Fields
                If excludeScreenGrid <> "AdditionalDemoItemGrid" Then
                    .AdditionalDemoItemGrid.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenGrid <> "JobCheckList_ItemsDemonstratedGrid" Then
                    .JobCheckList_ItemsDemonstratedGrid.ControlPermissions.ModalPermissionType = permissionType
                End If
                If excludeScreenGrid <> "JobOperatorGrid" Then
                    .JobOperatorGrid.ControlPermissions.ModalPermissionType = permissionType
                End If
            End With

        End Sub

#End Region

#Region "Control validity - custom logic"

        ''' <summary>
        ''' The Main tab is valid only when the client, job type, machine and job date all have
        ''' values. The first missing one returns False.
        ''' </summary>
        Public Function Main_IsValid() As Boolean

            ' Verify required data has been entered.
            If Not _cfg.Fields.ClientID.HasValue Then
                Return False
            End If
            If Not _cfg.Fields.JobTypeID.HasValue Then
                Return False
            End If
            If Not _cfg.Fields.MachineID.HasValue Then
                Return False
            End If
            If Not _cfg.Fields.JobDateDatePicker.Value.HasValue Then
                Return False
            End If


            Return True

        End Function


        ''' <summary>
        ''' Service data is valid only when EngineerUID has a value.
        ''' </summary>
        Public Function Service_IsValid() As Boolean

            ' Verify required data has been entered.
            If Not _cfg.Fields.EngineerUID.HasValue Then
                Return False
            End If

            Return True

        End Function


        ''' <summary>
        ''' A denied grid or one with no data table counts as valid, so it never blocks Save on its
        ''' own.
        ''' </summary>
        Public Function TimesheetSummaryGrid_IsValid() As Boolean

            ' Ignore models with no data entered.
            If _cfg.Fields.TimesheetSummaryGrid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse
               _cfg.Fields.TimesheetSummaryGrid.Data Is Nothing Then
                Return True
            End If

            ' Verify all rows in grid data are valid.
            Dim invalidRows As Boolean
            ' True if any row has IsValid set to False. An empty table yields False here.
            invalidRows = _cfg.Fields.TimesheetSummaryGrid.Data.AsEnumerable.Any(Function(row) (Not row.Field(Of Boolean?)(Fields.TimesheetSummaryGrid_Columns.COLUMN_ISVALID.ColumnName)).GetValueOrDefault())
            ' Verify the current row is valid, if grid is dirty and no invalid rows exist.
            If invalidRows = False AndAlso _cfg.Fields.TimesheetSummaryGrid.IsDirty Then
                ' Only when no stored row is invalid and the grid is dirty does the current row
                ' decide the result. A Nothing CurrentRow therefore makes the grid invalid and
                ' keeps Save denied.
                Return TimesheetSummaryGrid_RowIsValid(_cfg.Fields.TimesheetSummaryGrid.CurrentRow)
            End If

            Return Not invalidRows

        End Function

        ''' <summary>
        ''' The only case here that rejects a row is a missing row. Every row that exists returns
        ''' True.
        ''' </summary>
        Public Function TimesheetSummaryGrid_RowIsValid(ByVal row As GridRow) As Boolean

            ' Verify row exists.
            If row Is Nothing Then
                Return False
            End If

            ' A row marked deleted is accepted without further checks.
            If row.ValidationValue(Fields.TimesheetSummaryGrid_Columns.COLUMN_ISDELETED) Then
                Return True
            End If

            Return True

        End Function


#End Region

    End Class

End Namespace
