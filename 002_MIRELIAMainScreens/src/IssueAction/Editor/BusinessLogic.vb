' Drives an editor dialog that records an action against an issue, and keeps its cascading
' lookups, control permissions and save flow in step. A change of issue reloads the client and
' machine, and each of those reloads the job list. Picking a job reloads the engineer list. The
' edit handlers set the data binder's dirty flag and call Main_RefreshControlPermissions, which
' sets the Save, Cancel and Delete buttons from that flag. RefreshState builds a State from the
' fields and lays state permissions over the editable controls. Handlers send failures to
' _cfg.SetAbortAndClose, and their Finally blocks raise the critical-error screen once that flag
' is set.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.CACHE
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace IssueAction.Editor
Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen configuration, the only route to the fields, data binder, dialog form, spawn
    ''' parameters and reset or close options used below.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Set only by RefreshState, so it stays Nothing until RefreshState has run once.
    ''' </summary>
    Private _currentState As State
    ''' <summary>
    ''' Returns Nothing if read before the first RefreshState.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Handles the screen's shortcut keys; each matched key exits straight away, and any other key
    ''' passes through with no effect.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg

                '---------------------------------------------------------------------------------
                '---------------------------------------------------------------------------------
                If e.KeyCode = System.Windows.Forms.Keys.F7 Then
                    ' F7 and F8 both move focus from the active control, passing opposite flags to
                    ' SelectNextControl.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Exit Sub
                ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Exit Sub
                End If

                '---------------------------------------------------------------------------------
                '---------------------------------------------------------------------------------
                If e.KeyCode = Keys.F12 Then
                    ' F12 and F11 only highlight their buttons; the Alt combinations below are the
                    ' ones that run the action.
                    _cfg.Fields.MainSaveButton.Highlight()
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Alt+S saves only when the button's current permission is Enabled, so a
                    ' shortcut cannot get past a disabled Save button. The button is selected
                    ' first, then the click handler runs with Nothing for sender and args.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                '---------------------------------------------------------------------------------
                '---------------------------------------------------------------------------------
                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Exit Sub
                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

            End With
        Catch dlEx As ScreenDataException
            ' A ScreenDataException brings its own error type, parameter text and user message;
            ' any other exception is reported as an unhandled screen exception.
            _cfg.SetAbortAndClose(dlEx.ErrorType, dlEx.Message, Nothing, dlEx.ParameterText, dlEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Runs on every exit path, including the Exit Sub returns above. It checks the shared
            ' abort flag whether or not this call set it.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A null IssueID clears both ClientID and MachineID. Otherwise the issue is fetched twice,
    ''' once for each column, and both values are read as nullable integers.
    ''' </summary>
    Public Sub IssueID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                '--------------------------------------------------
                .ClientID = If(.IssueID IsNot Nothing, APSV.DataLayer.Issue.Get(.IssueID).GetSingleValue(Of Int32?)(Common.DAL.Silos.Issue.Fields.CLIENTID, True), Nothing)
                ' ClientID is assigned and its handler runs before MachineID changes, so the job
                ' list is loaded once with the new client and the old machine, then again below
                ' with both new values.
                ClientID_TextChanged(sender, e)
                '--------------------------------------------------
                .MachineID = If(.IssueID IsNot Nothing, APSV.DataLayer.Issue.Get(.IssueID).GetSingleValue(Of Int32?)(Common.DAL.Silos.Issue.Fields.MACHINEID, True), Nothing)
                MachineID_TextChanged(sender, e)
                '--------------------------------------------------
            End With
        Catch dlEx As ScreenDataException
            _cfg.SetAbortAndClose(dlEx.ErrorType, dlEx.Message, Nothing, dlEx.ParameterText, dlEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    Public Sub ActionDetailsTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                ' Any edit to the details text marks the record dirty, which in turn turns on Save
                ' and changes the Cancel caption.
                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)
            End With
        Catch dlEx As ScreenDataException
            _cfg.SetAbortAndClose(dlEx.ErrorType, dlEx.Message, Nothing, dlEx.ParameterText, dlEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    Public Sub Close_IssueCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)
            End With
        Catch dlEx As ScreenDataException
            _cfg.SetAbortAndClose(dlEx.ErrorType, dlEx.Message, Nothing, dlEx.ParameterText, dlEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the job selection and reloads the job list, filtered by the current ClientID and
    ''' MachineID. The loaded list is kept in SCREENDATA.JobIDComboBox_CACHEITEM.
    ''' </summary>
    Public Sub ClientID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                '--------------------------------------------------
                .JobIDComboBox.SelectedValue = Nothing
                .JobIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                SCREENDATA.JobIDComboBox_CACHEITEM = APSV.DataLayer.Job_SimpleList.Get(.ClientID, True, .MachineID)
                ' A failed lookup becomes a ScreenDataException, which the Catch below turns into
                ' an abort of the screen.
                If Not SCREENDATA.JobIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.JobIDComboBox_CACHEITEM, False, False)
                ' Events are suppressed only around Initialize, so filling the combo does not
                ' trigger the screen's change handlers.
                WFSV.IsSuppressEvents = True
                .JobIDComboBox.Initialize(
                    SCREENDATA.JobIDComboBox_CACHEITEM.Data,
                    Common.DAL.Silos.Job_SimpleList.Fields.JOBID,
                    Common.DAL.Silos.Job_SimpleList.Fields.FULLJOBNUMBER)
                WFSV.IsSuppressEvents = False
                '--------------------------------------------------

            End With
        Catch dlEx As ScreenDataException
            _cfg.SetAbortAndClose(dlEx.ErrorType, dlEx.Message, Nothing, dlEx.ParameterText, dlEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same body as ClientID_TextChanged, since the job list depends on both IDs; a change to one
    ''' must be made in the other too.
    ''' </summary>
    Public Sub MachineID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                '--------------------------------------------------
                .JobIDComboBox.SelectedValue = Nothing
                .JobIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                SCREENDATA.JobIDComboBox_CACHEITEM = APSV.DataLayer.Job_SimpleList.Get(.ClientID, True, .MachineID)
                If Not SCREENDATA.JobIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.JobIDComboBox_CACHEITEM, False, False)
                WFSV.IsSuppressEvents = True
                .JobIDComboBox.Initialize(
                    SCREENDATA.JobIDComboBox_CACHEITEM.Data,
                    Common.DAL.Silos.Job_SimpleList.Fields.JOBID,
                    Common.DAL.Silos.Job_SimpleList.Fields.FULLJOBNUMBER)
                WFSV.IsSuppressEvents = False
                '--------------------------------------------------

            End With
        Catch dlEx As ScreenDataException
            _cfg.SetAbortAndClose(dlEx.ErrorType, dlEx.Message, Nothing, dlEx.ParameterText, dlEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The engineer list depends on the chosen job. It is cleared every time, then reloaded for the
    ''' new job. With no job selected it is made read-only instead.
    ''' </summary>
    Public Sub JobIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                '--------------------------------------------------
                .AddedByUIDComboBox.SelectedValue = Nothing
                If .JobIDComboBox.SelectedValue IsNot Nothing Then
                    .AddedByUIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
                    ' Engineers are fetched by the selected job's ID, and the list is stored in
                    ' SCREENDATA.AddedByUIDComboBox_CACHEITEM.
                    SCREENDATA.AddedByUIDComboBox_CACHEITEM = APSV.DataLayer.JobEngineer_List.Get(.JobIDComboBox.SelectedValue)
                    If Not SCREENDATA.AddedByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.AddedByUIDComboBox_CACHEITEM, False, False)
                    WFSV.IsSuppressEvents = True
                    .AddedByUIDComboBox.Initialize(
                        SCREENDATA.AddedByUIDComboBox_CACHEITEM.Data,
                        Common.DAL.Silos.JobEngineer_List.Fields.ENGINEERUID,
                        Common.DAL.Silos.JobEngineer_List.Fields.ENGINEERUSERDISPLAYNAME)
                    WFSV.IsSuppressEvents = False
                Else
                    .AddedByUIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If
                '--------------------------------------------------

                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)

            End With
        Catch dlEx As ScreenDataException
            _cfg.SetAbortAndClose(dlEx.ErrorType, dlEx.Message, Nothing, dlEx.ParameterText, dlEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    Public Sub AddedByUIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Call Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.None, Nothing)
            End With
        Catch dlEx As ScreenDataException
            _cfg.SetAbortAndClose(dlEx.ErrorType, dlEx.Message, Nothing, dlEx.ParameterText, dlEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the modal permission layer of the three main buttons from the binder's dirty flag and
    ''' ActionID. It has no Try block of its own, so exceptions reach the calling handler's Catch.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields

            Dim newDirtyPermissionType As PermissionType
            Dim newSavePermissionType As PermissionType
            Dim currentIsDirty As Boolean = _cfg.DataBinder.IsDirty

            ' Always True here, so the Save test below depends only on the dirty flag.
            Dim isAlreadySaved As Boolean = True

            ' _isDirty is updated only when the binder's flag differs from the last value seen
            ' here.
            If currentIsDirty <> _isDirty Then
                _isDirty = currentIsDirty
                If currentIsDirty Then
                    newDirtyPermissionType = PermissionType.ReadOnly
                    newSavePermissionType = PermissionType.Disabled
                Else
                    newDirtyPermissionType = PermissionType.Enabled
                    newSavePermissionType = PermissionType.Enabled
                End If
            End If

            '--------------------------------------
            If currentIsDirty AndAlso isAlreadySaved Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            '--------------------------------------
            If Not currentIsDirty Then
                .MainCancelButton.ResetCaption()
            Else
                ' The ampersand makes C the access key; when the form is clean, the button's
                ' default caption is restored instead.
                .MainCancelButton.Caption = "&Cancel"
            End If
            ' Cancel stays enabled whatever the dirty state, so the dialog can always be left.
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

            '--------------------------------------
            If .ActionID IsNot Nothing Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

        End With
    End Sub
    ''' <summary>
    ''' Last dirty value seen by Main_RefreshControlPermissions; starts False.
    ''' </summary>
    Private _isDirty As Boolean

    Protected Function GetState() As State
        ' The first two flags come from whether ActionID is null. The third is set only when
        ' GeneralHelpers.ExactMatch finds IsComplete matching True.
        Dim fields As Fields = _cfg.Fields
        Return New State(
            fields.ActionID Is Nothing,
            fields.ActionID IsNot Nothing,
            GeneralHelpers.ExactMatch(fields.IsComplete, True))
    End Function

    ''' <summary>
    ''' Rebuilds the state layer of the permissions. It resets each affected control, sets ReadOnly
    ''' where the new State calls for it, then applies the combined result.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = Me.GetState()
                ' The reset must come before the ReadOnly settings. Without it, a ReadOnly left
                ' over from an earlier state would stay on after the state changes.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .ActionDetailsTextBox.ControlPermissions.ResetState()
                .Close_IssueCheckBox.ControlPermissions.ResetState()
                .JobIDComboBox.ControlPermissions.ResetState()
                .AddedByUIDComboBox.ControlPermissions.ResetState()
                If _currentState.IsComplete Then .ActionDetailsTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.IsComplete Then .AddedByUIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.IsComplete Then .JobIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                ' In edit state the close checkbox is read-only even when the action is not
                ' complete; a complete action locks it anyway.
                If _currentState.Edit Then .Close_IssueCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                If _currentState.IsComplete Then .Close_IssueCheckBox.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                ' A complete action locks Save and Delete along with every editable field. Cancel
                ' is not touched, so it stays usable.
                If _currentState.IsComplete Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                    .MainDeleteButton.ControlPermissions.StatePermissionType = Security.PermissionType.ReadOnly
                End If
                ' ApplyPermissionType is called only after all state values are set, so each
                ' control is applied once with its final value.
                .ActionDetailsTextBox.ControlPermissions.ApplyPermissionType()
                .Close_IssueCheckBox.ControlPermissions.ApplyPermissionType()
                .JobIDComboBox.ControlPermissions.ApplyPermissionType()
                .AddedByUIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With
        Catch dlEx As ScreenDataException
            _cfg.SetAbortAndClose(dlEx.ErrorType, dlEx.Message, Nothing, dlEx.ParameterText, dlEx.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Save runs as PreSave, then Save, then PostSave, and ends by closing, reloading or resetting
    ''' the dialog.
    ''' </summary>
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim allProcsSuccessful As Boolean = True
        ' Never changed from True, so only allProcsSuccessful and the configuration flags decide
        ' the outcome below.
        Dim isCloseOnSave As Boolean = True
        Dim isPostSaveActivitiesExecuted As Boolean = False

        With _cfg.Fields
            ' Re-checks the permission because this handler is also called directly by the Alt+S
            ' shortcut, not only by a button click.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub
            ' A False from PreSave stops the save before anything is written.
            If _cfg.DataBinder.Main_PreSave = False Then Exit Sub
            allProcsSuccessful = _cfg.DataBinder.Main_Save()
            If allProcsSuccessful Then isPostSaveActivitiesExecuted = True
            ' PostSave runs only after a successful save. It shows its own error message, and its
            ' Boolean result is not read here, so the steps below depend only on the save.
            If isPostSaveActivitiesExecuted Then _cfg.BusinessLogic.Main_PostSave()

            '------------------------------------------------------------------------------------------
            If allProcsSuccessful And isCloseOnSave Then
                ' A close-on-save dialog closes with OK. Otherwise, unless a reset is configured,
                ' the screen reloads with the saved ActionID in the spawn parameters, so a newly
                ' added action reopens as an existing record.
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                ElseIf _cfg.IsResetOnSave = False Then
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.ActionID = .ActionID
                    _cfg.Refresh()
                End If
            End If

            '------------------------------------------------------------------------------------------
            If allProcsSuccessful And isCloseOnSave AndAlso _cfg.IsResetOnSave Then
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If

        End With
    End Sub

    ''' <summary>
    ''' Closes with Cancel without checking the dirty flag, so unsaved edits are dropped without a
    ''' prompt.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End With
    End Sub

    Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' Any answer other than Yes leaves the record and the dialog as they are.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) <> DialogResult.Yes Then Exit Sub
            Dim ok As Boolean = False
            ok = _cfg.DataBinder.Delete()
            ' The dialog closes with OK only when the delete succeeds; after a failed delete it
            ' stays open.
            If ok Then _cfg.DialogForm.DialogResult = DialogResult.OK
        End With
    End Sub

    ''' <summary>
    ''' Closes the linked issue after a save when the close checkbox is ticked. It returns True when
    ''' there is nothing to do or the close works, and False after a failed close.
    ''' </summary>
    Friend Function Main_PostSave() As Boolean
        With _cfg.Fields
            '--------------------------------------------------
            If .Close_IssueCheckBox.IsChecked <> True Then Return True
            '--------------------------------------------------

            Dim allSuccessful As Boolean = True
            Dim result As ProcResult

            ' The issue is closed in its own data-layer call, after the action has already been
            ' saved, so a failure here does not undo the saved action.
            result = APSV.DataLayer.Issue_Close.Execute(.IssueID)
            If Not result.Success Then
                allSuccessful = False
                ' Only failures that are not validation failures are logged; the user is shown the
                ' message in both cases.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

            End If

            Return allSuccessful
        End With
    End Function
End Class
End Namespace
