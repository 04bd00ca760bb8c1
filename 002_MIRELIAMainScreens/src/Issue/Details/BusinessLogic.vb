' Drives an issue details screen. It opens editor dialogs for new issues and issue actions, closes
' or re-opens the issue, handles keyboard shortcuts, and saves, cancels and deletes. It also works
' out which controls are usable from the screen's dirty and valid status and from a snapshot of
' the record's state. All shared data goes through the Configuration passed to the constructor:
' its Fields, DataBinder, Refresh and abort flags. Edit handlers mark the DataBinder dirty and
' then call Main_RefreshControlPermissions, which keeps the last dirty value it acted on.
' RefreshState is the only place that fills CurrentState.
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Constants
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Namespace Issue.Details
Public Class BusinessLogic
''' <summary>
''' Screen configuration given at construction. Every method reaches the screen's fields, data
''' binder, refresh and close-on-error machinery through it.
''' </summary>
Private ReadOnly _cfg As Configuration
''' <summary>
''' Snapshot built by the last RefreshState call. It holds its default value until RefreshState
''' first runs, because nothing else assigns the backing field.
''' </summary>
Friend ReadOnly Property CurrentState As State
    Get
        Return _currentState
    End Get
End Property
Private _currentState As State
#Region "General"
    ''' <summary>
    ''' Opens the issue editor as a modal dialog, seeded with this screen's client and machine IDs.
    ''' If the user did not cancel and the editor produced an issue ID, a new details screen is
    ''' opened for that issue.
    ''' </summary>
    Public Sub ADDISSUEBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Dim screenResult As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {.ClientID = _cfg.Fields.ClientID, .MachineID = _cfg.Fields.MachineID})

            Dim editorFields As Editor.Fields = CType(screenResult.Fields, Editor.Fields)
            ' AndAlso short-circuits, so IssueID is read only for a non-cancelled result. The
            ' HasValue check also skips dialogs that closed without creating a record.
            If (screenResult.Result <> DialogResult.Cancel) AndAlso (editorFields.IssueID.HasValue) Then
                MIRELIA.Main.BaseForms.MainForm.OpenScreen(GetType(Configuration), New SpawnParameters With {.IssueID = editorFields.IssueID}, False)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Only stores the configuration. Permission and state setup happen later, through RefreshState
    ''' and Main_RefreshControlPermissions.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub
    ''' <summary>
    ''' Opens the issue action editor for this issue. The screen refreshes only while it has no
    ''' unsaved edits. When clean, it refreshes if the dialog was not cancelled, or if the result
    ''' reports a row version validation, so that case refreshes even after a cancel.
    ''' </summary>
    Public Sub MAIN_ADDISSUEACTIONBUTTON_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Dim screenResult As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(IssueAction.Editor.Configuration), New IssueAction.Editor.SpawnParameters With {.IssueID = _cfg.Fields.IssueID})

            If Not _cfg.DataBinder.IsDirty AndAlso ((screenResult.Result <> DialogResult.Cancel) OrElse screenResult.HasRowVersionValidation) Then
                _cfg.Refresh() 'Refresh
            End If
        End With
    End Sub
    ''' <summary>
    ''' Works out the action from the two completion flags, and acts only when exactly one applies.
    ''' Zero or more than one is logged as a screen runtime error and shown to the user. Both flags
    ''' are read with .Value, so each nullable must hold a value or the read throws.
    ''' </summary>
    Public Sub CloseIssueButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            Dim isAllowAdd As Boolean = .IsNotComplete.Value
            Dim isAllowDelete As Boolean = .IsComplete.Value
            ' The count is tested against 0, 1 and more than 1 to choose between the two error
            ' messages and the action. For example, IsNotComplete True with IsComplete False gives
            ' one valid action.
            Dim cond As Integer = GeneralHelpers.BoolCount(isAllowAdd, isAllowDelete)
            If cond <> 1 Then
                Dim msg As String = String.Empty
                If cond = 0 Then
                    msg = "There is no valid action for this button"
                End If
                If cond > 1 Then
                    msg = "There is more than one valid action for this button"
                End If
                MainForm.LogScreenRuntimeError(msg)
                MessageBoxHelper.ShowOK(msg)
            Else
                ' Both branches call CloseIssue, because CloseIssue itself picks close or re-open
                ' from the same flags.
                If isAllowAdd Then _cfg.BusinessLogic.CloseIssue()
                If isAllowDelete Then _cfg.BusinessLogic.CloseIssue()
            End If
        End With
    End Sub
#End Region
#Region "FORM EVENTS"
    ''' <summary>
    ''' Keyboard shortcuts for the screen. F7 and F8 move focus from the active control, passing
    ''' False and True respectively. F12 and F11 only focus the Save and Cancel buttons. Alt+S and
    ''' Alt+C also run them, but only on the Main tab and while the button is Enabled.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
Try
       With _cfg
            If e.KeyCode = System.Windows.Forms.Keys.F7 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
            ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
            ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
                If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainSaveButton.Select()
            ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                    .Fields.MainSaveButton.Select()
                    ' The handler is called directly with no sender or event args.
                    ' MainSaveButton_Click checks the Save permission again itself.
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
            ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
                If .Fields.Tabs.SelectedTab = "Main" Then _cfg.Fields.MainCancelButton.Select()
            ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Main" Then
                    .Fields.MainCancelButton.Select()
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
            End If
        End With
Catch ex As Structures.ScreenDataException
    _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

Catch ex As System.Exception
    _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
Finally
    ' The Finally block escalates whenever the abort flag is set, whether a catch above set it or
    ' earlier code did.
    If _cfg.IsAbortAndClose Then MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(_cfg)
End Try
    End Sub


#End Region
#Region "TAB FUNCTIONS"


#Region "MAIN TAB"
    ''' <summary>
    ''' The action grid is initialised lazily, once. Data is reloaded unless all three hold: the
    ''' screen is already initialised, the grid has no pending edits, and the grid data is valid. On
    ''' the first load _cfg.IsInitialised is false, so the grid always loads and its dependency
    ''' permission is set to Enabled.
    ''' </summary>
    Public Sub RefreshGrids_MainTab(ByVal sender As Object, ByVal e As System.EventArgs)
        'INITIALISE THE GRID IF NOT ALREADY INITIALISED
        If Not _cfg.Fields.IssueActionGrid.IsInitialised Then _cfg.Fields.IssueActionGrid.Initialise()
        'REFRESH DATA UNLESS HAS BEEN INITIALISED AND GRID ISN'T DIRTY AND DATA IS VALID
        If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.IssueActionGrid.IsDirty AndAlso IssueActionGrid_DATA.IsValid()) Then
            _cfg.DataBinder.Refresh_IssueActionGrid()
            'ACTION GRID PERMISSIONS
            _cfg.Fields.IssueActionGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
    End Sub
    ''' <summary>
    ''' Only the edit button name is handled, and other button names do nothing. A row with no
    ''' ActionID exits before any dialog opens. Unlike the Add Action button, this refresh does not
    ''' check whether the screen is dirty.
    ''' </summary>
    Public Sub IssueActionGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "ISSUEACTIONGRID_EDITISSUEACTIONBUTTON"
                    If row.Value(Fields.IssueActionGrid_Columns.ActionID) Is Nothing Then Exit Sub 'Nothing to edit
                    Dim screenResult As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(IssueAction.Editor.Configuration), New IssueAction.Editor.SpawnParameters With {.ActionID = row.Value(Fields.IssueActionGrid_Columns.ActionID)})
                    If (screenResult.Result <> DialogResult.Cancel) OrElse screenResult.HasRowVersionValidation Then
                        _cfg.Refresh() 'Refresh
                    End If
            End Select
        End With
    End Sub
    ''' <summary>
    ''' A double-click acts as the edit button. That happens when the edit column's current
    ''' permission is Enabled, or when it is ReadOnly while being neither a data action nor modal.
    ''' The shared column definition is read through the Fields type, not the instance.
    ''' </summary>
    Friend Sub IssueActionGrid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
        With _cfg.Fields
            If (Fields.IssueActionGrid_Columns.EditIssueActionButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) OrElse (Fields.IssueActionGrid_Columns.EditIssueActionButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.IssueActionGrid_Columns.EditIssueActionButton.IsDataAction AndAlso Not Fields.IssueActionGrid_Columns.EditIssueActionButton.ControlPermissions.IsModal) Then
                IssueActionGrid_ButtonClick(sender, "ISSUEACTIONGRID_EDITISSUEACTIONBUTTON", row)
            End If
        End With
    End Sub
#Region "DATABINDING"
    ''' <summary>
    ''' Any change marks the screen dirty and re-runs the permission logic as an Entry interaction.
    ''' The first change of a clean screen switches the main form into modal mode. Errors follow the
    ''' same abort-and-close pattern as KeyDown.
    ''' </summary>
    Public Sub ActionPriorityIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Entry)
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Same dirty-and-refresh pattern as the priority combo box, triggered by a due date change.
    ''' </summary>
    Public Sub DueDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Entry)
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Same dirty-and-refresh pattern, triggered by edits to the issue details text.
    ''' </summary>
    Public Sub IssueDetailsTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Entry)
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
    ''' <summary>
    ''' Same dirty-and-refresh pattern, triggered by edits to the issue title.
    ''' </summary>
    Public Sub IssueTitleTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Entry)
            End With
        Catch ex As Structures.ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

        Catch ex As System.Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If _cfg.IsAbortAndClose Then MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub
#Region "PERMISSIONS"
    ''' <summary>
    ''' Last dirty value the permission refresh acted on. It starts False, so calls on a clean
    ''' screen skip the modal block until something becomes dirty.
    ''' </summary>
    Dim _IsDirty As Boolean

    ''' <summary>
    ''' Recomputes control permissions from the screen's dirty and valid status. The costly modal
    ''' changes run only when the dirty value differs from _IsDirty. For example, the first
    ''' keystroke sets dirty True against a stored False. That makes the main form modal, other
    ''' windows and menus ReadOnly, and Delete, Add Issue, Close Issue and Add Action Disabled.
    ''' Later keystrokes skip that block, and the Save and Cancel rules below run on every call.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty 'BOOLEAN TO CHECK IF THE SCREEN IS DIRTY
            Dim isValid As Boolean = True 'BOOLEAN TO CHECK IF THE SCREEN HAS PASSED ALL VALIDATION
            Dim dirtyPermissionType As PermissionType
            Dim validPermissionType As PermissionType
            ' Validity is evaluated on every call, because the Save button depends on it even when
            ' the dirty status has not changed.
            If Not Main_IsValid() Then isValid = False
            'ONLY RESET PERMISSIONS FOR NON-ACTIVE SCREENS IF THE DIRTY STATUS HAS CHANGED
            If isDirty <> _IsDirty Then
                _IsDirty = isDirty
                'SET MODAL PROPERTY OF MAIN FORM
                CloudStreet.WinForms.Base.App.MainForm.IsModal = isDirty
                'SET PERMISSIONS DEPENDING ON DIRTY STATUS
                If isDirty Then
                    dirtyPermissionType = PermissionType.ReadOnly
                    validPermissionType = PermissionType.Disabled
                Else
                    dirtyPermissionType = PermissionType.Enabled
                    validPermissionType = PermissionType.Enabled
                End If
                'SET NON-ACTIVE WINDOW PERMISSIONS
                CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(dirtyPermissionType)
                CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = dirtyPermissionType
                CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = dirtyPermissionType
                _cfg.Fields.DeleteButton.ControlPermissions.ModalPermissionType = validPermissionType
                _cfg.Fields.AddIssueButton.ControlPermissions.ModalPermissionType = validPermissionType
                _cfg.Fields.CloseIssueButton.ControlPermissions.ModalPermissionType = validPermissionType

                'SET FIELD CONTROL PERMISSIONS
                Select Case userInteractionType
                    Case UserInteractionType.Grid
                        With _cfg.Fields
                            .ActionPriorityIDComboBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .AddedByUserDisplayNameTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .AddedDateTimeTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .ClientNameTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .CompletedByUserDisplayNameTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .CompletedDateTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .DueDateDatePicker.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .IssueDetailsTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .IssueNumberTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .IssueStatusNameTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .IssueTitleTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .MachineFullNameTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                        End With
                    Case UserInteractionType.Entry
                    Case UserInteractionType.Both
                        With _cfg.Fields
                            .ActionPriorityIDComboBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .AddedByUserDisplayNameTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .AddedDateTimeTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .ClientNameTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .CompletedByUserDisplayNameTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .CompletedDateTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .DueDateDatePicker.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .IssueDetailsTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .IssueNumberTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .IssueStatusNameTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .IssueTitleTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                            .MachineFullNameTextBox.ControlPermissions.ModalPermissionType = dirtyPermissionType
                        End With
                End Select

                _cfg.Fields.Main_AddIssueActionButton.ControlPermissions.ModalPermissionType = validPermissionType
                ' The edit column button is ReadOnly while dirty. RowDoubleClick tests for that
                ' permission type.
                Fields.IssueActionGrid_Columns.EditIssueActionButton.ControlPermissions.ModalPermissionType = dirtyPermissionType
            End If
            ' Save is Enabled only when there are edits and they pass Main_IsValid. For example, a
            ' title typed with no priority selected leaves Save Disabled.
            If isDirty AndAlso isValid Then
                _cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                _cfg.Fields.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
            ' Cancel stays Enabled for an unsaved new record even when clean, because
            ' CancelButton_Click then closes the screen instead of refreshing.
            If isDirty OrElse Not _cfg.Fields.IssueID.HasValue Then
                _cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                _cfg.Fields.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
            'GRID PERMISSIONS
            _cfg.Fields.IssueActionGrid.ApplyPermissionType()
        End With
    End Sub
    ''' <summary>
    ''' A record is valid only with a machine ID, a selected priority and a title value that is not
    ''' Nothing. Each missing item returns False immediately.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If Not .MachineID.HasValue Then Return False
            If .ActionPriorityIDComboBox.SelectedValue Is Nothing Then Return False
            If .IssueTitleTextBox.Value Is Nothing Then Return False

            Return True
        End With
    End Function
#End Region
#End Region
#End Region
#End Region
#Region "DATABINDING"
#Region "FORM STATE"
    ''' <summary>
    ''' Builds the state snapshot from three facts: no IssueID (a new record), an IssueID present,
    ''' and a completed date present. RefreshState reads Add and HasCompletedDate from it.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return New State(Not .IssueID.HasValue, .IssueID.HasValue, .CompletedDateTextBox.Value IsNot Nothing)
        End With
    End Function
    ''' <summary>
    ''' Takes a fresh state snapshot, resets the state permissions of the affected controls, sets
    ''' restrictions from the snapshot, then applies them. The reset comes first so the restrictions
    ''' set below reflect only the current snapshot. Errors use the same abort-and-close pattern as
    ''' the event handlers.
    ''' </summary>
    Public Sub RefreshState()
Try
        With _cfg.Fields
            'SET STATE
            _currentState = GetState()
            'RESET PERMISSIONS
            .MainTab.ControlPermissions.ResetState()
            .ActionPriorityIDComboBox.ControlPermissions.ResetState()
            .DueDateDatePicker.ControlPermissions.ResetState()
            .IssueDetailsTextBox.ControlPermissions.ResetState()
            .IssueTitleTextBox.ControlPermissions.ResetState()
            .DeleteButton.ControlPermissions.ResetState()
            .AddIssueButton.ControlPermissions.ResetState()
            .CloseIssueButton.ControlPermissions.ResetState()
            .Main_AddIssueActionButton.ControlPermissions.ResetState()
            'SET READONLY PERMISSIONS ON LOCKED CONTROLS
            If _currentState.HasCompletedDate Then .ActionPriorityIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
            If _currentState.HasCompletedDate Then .DueDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
            If _currentState.HasCompletedDate Then .IssueDetailsTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
            If _currentState.HasCompletedDate Then .IssueTitleTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
            'SET DISABLED PERMISSIONS ON INVISIBLE CONTROLS
            If _currentState.Add Then .DeleteButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
            If _currentState.Add Then .AddIssueButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
            If _currentState.Add Then .CloseIssueButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
            If _currentState.Add Then .Main_AddIssueActionButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
            ' Adding actions is also Disabled on a completed issue, so this button can be disabled
            ' for either reason.
            If _currentState.HasCompletedDate Then .Main_AddIssueActionButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
            'APPLY STATE PERMISSIONS
            .ActionPriorityIDComboBox.ControlPermissions.ApplyPermissionType()
            .DueDateDatePicker.ControlPermissions.ApplyPermissionType()
            .IssueDetailsTextBox.ControlPermissions.ApplyPermissionType()
            .IssueTitleTextBox.ControlPermissions.ApplyPermissionType()
            .DeleteButton.ControlPermissions.ApplyPermissionType()
            .AddIssueButton.ControlPermissions.ApplyPermissionType()
            .CloseIssueButton.ControlPermissions.ApplyPermissionType()
            .Main_AddIssueActionButton.ControlPermissions.ApplyPermissionType()
            ' The tab's permission is applied after its child controls.
            .MainTab.ControlPermissions.ApplyPermissionType()
        End With
Catch ex As Structures.ScreenDataException
    _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, , ex.ParameterText, ex.UserErrorMessage)

Catch ex As System.Exception
    _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
Finally
    If _cfg.IsAbortAndClose Then MIRELIA.Main.BaseForms.MainForm.ScreenCriticalError(_cfg)
End Try
    End Sub
#End Region
    ''' <summary>
    ''' The permission guard repeats the Alt+S check, so direct calls cannot save while Save is
    ''' disabled. Main_PreSave can stop the save before anything is written. The screen refreshes
    ''' only after Main_Save reports success. On failure the screen keeps its current edits and
    ''' permissions.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim isSuccess As Boolean = True
        Dim shouldRefresh As Boolean = True
        Dim hasRowVersionValidation As Boolean = False
        With _cfg.Fields
            If Not (.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then Exit Sub

            If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
            isSuccess = _cfg.DataBinder.Main_Save()
            If isSuccess Then hasRowVersionValidation = True
            If (isSuccess And shouldRefresh) Then _cfg.Refresh()
        End With
    End Sub
    ''' <summary>
    ''' For a new record with no IssueID, the dirty flag is cleared before closing.
    ''' Main_RefreshControlPermissions then sees a change from True to False, switches the main form
    ''' out of modal mode and restores Enabled permissions on other windows and menus. Both is
    ''' passed so the field controls are reset too. Existing records are refreshed instead of
    ''' closed.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            If Not .IssueID.HasValue Then
                'THERE IS NO RECORD ID - CLOSE SCREEN
                _cfg.DataBinder.IsDirty = False
                Main_RefreshControlPermissions(UserInteractionType.Both)
                CloudStreet.WinForms.Base.App.MainForm.CloseScreen(_cfg)
            Else
                'REFRESH SCREEN INSTEAD OF CLOSING
                _cfg.Refresh()
            End If
        End With
    End Sub
    ''' <summary>
    ''' Asks for confirmation, then deletes through the data binder. The screen closes only when the
    ''' delete succeeds, so a failed delete leaves it open.
    ''' </summary>
    Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?") = DialogResult.Yes Then
                'DELETE CONFIRMED
                Dim isSuccess As Boolean = False
                isSuccess = _cfg.DataBinder.Delete()
                If isSuccess Then CloudStreet.WinForms.Base.App.MainForm.CloseScreen(_cfg)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Resets the status box colours first, using an empty Color and the background for a fixed
    ''' index 12. That way an issue with no traffic light does not keep colours from a previous
    ''' load. When a TrafficLightID exists, the foreground and background come from that ID, and the
    ''' permission is reapplied to show the colours.
    ''' </summary>
    Friend Sub ApplyTrafficLight()
        With _cfg.Fields
            .IssueStatusNameTextBox.ForeColor = New Color

            .IssueStatusNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(12)
            If .TrafficLightID.HasValue Then
                .IssueStatusNameTextBox.ForeColor = Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
                .IssueStatusNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
            End If
            .IssueStatusNameTextBox.ControlPermissions.ApplyPermissionType()
        End With
    End Sub
    Friend Function CloseIssue() As Boolean
        With _cfg.Fields
            ' The prompt says re-open when IsComplete is True and close otherwise, with the issue
            ' number shown. For example, IsComplete False gives the close prompt.
            Dim msg As String = String.Format("Are you sure you want to {0} Issue Number {1}", If(.IsComplete.GetValueOrDefault, "re-open", "close"), .IssueNumberTextBox.Value)
            If Not String.IsNullOrEmpty(msg) Then
                ' Answering No returns False before any stored procedure runs or any refresh
                ' happens.
                If MessageBoxHelper.ShowYesNo(msg) = DialogResult.No Then Return False
            End If
            Dim procResult As ProcResult
            Dim isSuccess As Boolean = True
            ' The close procedure runs when IsNotComplete is True, and the re-open procedure when
            ' IsComplete is True. Missing flags count as False. The button handler ensures only
            ' one of these applies.
            If .IsNotComplete.GetValueOrDefault Then
                procResult = APSV.DataLayer.Issue_Close.Execute(.IssueID)
                If Not (procResult.Success) Then
                    isSuccess = False
                    ' Only non-validation failures are logged. Every failure shows the procedure's
                    ' user message.
                    If procResult.IsNotValidation Then MIRELIA.Main.BaseForms.MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage())

                End If
            End If
            If .IsComplete.GetValueOrDefault Then
                procResult = APSV.DataLayer.Issue_ReOpen.Execute(.IssueID)
                If Not (procResult.Success) Then
                    isSuccess = False
                    If procResult.IsNotValidation Then MIRELIA.Main.BaseForms.MainForm.LogScreenProcResultError(procResult)
                    MessageBoxHelper.ShowOK(procResult.UserErrorMessage())

                End If
            End If
            ' After a confirmed attempt the screen refreshes whether or not the procedure
            ' succeeded. The return value carries the outcome.
            _cfg.Refresh()
            Return isSuccess
        End With
    End Function
#End Region
End Class
End Namespace
