' Drives an editor screen for adding an issue action: it handles key presses and control change
' events, tracks unsaved edits, recomputes which buttons and fields are usable, and runs the save
' sequence. Every member works through the Configuration passed to the constructor, reaching
' controls through its Fields and also using its data binder, custom methods and dialog form. The
' event handlers and RefreshState share one Try pattern. A failure sets the configuration's
' abort-and-close state, and the Finally block then passes the configuration to
' MainForm.ScreenCriticalError. When a job or machine ID changes, the combo box that depends on it
' is reloaded from the data layer. Saving runs a permission check, binder and custom pre-save
' checks, the binder save, an optional issue close, and then a close or a refresh of the screen.
Option Explicit On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DTO.ScreenSpecific
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Structures.ControlTypes.RadMultiColumnComboBox
Imports MIRELIA.Common.Structures.Interfaces
Imports MIRELIA.Common.Structures.Interfaces.IDataComponent
Imports MIRELIA.Common.Structures.Interfaces.IStaticComponent


Namespace IssueAction_Add.Editor
''' <summary>
''' Holds no data of its own beyond the shared configuration, the computed screen state and one
''' cached dirty flag.
''' </summary>
Public Class BusinessLogic
  ''' <summary>
  ''' The single configuration shared with the rest of the screen; every method reads controls and
  ''' services through it.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
  ''' <summary>
  ''' Set only by RefreshState, through the auto-property's backing field, and stays Nothing until
  ''' RefreshState has run once.
  ''' </summary>
  Friend ReadOnly Property CurrentState As State
  Sub New(config As Configuration)
    Me._cfg = config
  End Sub
  ''' <summary>
  ''' The key checks run in order, so only the first matching branch acts on a key press.
  ''' </summary>
  Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
    Try
      With _cfg
        If e.KeyCode = Windows.Forms.Keys.F7 Then
          ' F7 and F8 move focus from the active control, passing False and True respectively to
          ' SelectNextControl.
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf e.KeyCode = Windows.Forms.Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
        ElseIf e.KeyCode = Windows.Forms.Keys.F12 Then
          ' F12 and F11 only highlight the save and cancel buttons; Alt+S and Alt+C actually run
          ' them.
          _cfg.Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.S Then
          ' The permission check stops the shortcut from doing what a disabled or read-only button
          ' would not allow.
          If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            _cfg.Fields.MainSaveButton.Select()
            ' Goes through the configuration's BusinessLogic with no sender or event args, and
            ' MainSaveButton_Click checks the permission again itself.
            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Windows.Forms.Keys.C Then
          If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            _cfg.Fields.MainCancelButton.Select()
            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With

    Catch ex As Common.Structures.ScreenDataException
      ' A ScreenDataException keeps its own error type and user message. Any other exception is
      ' reported as a ScreenUnhandledException.
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      ' Finally runs after either catch, so the critical-error path is taken whenever the abort
      ' flag is set, even if something else set it before this handler ran.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Reloads the engineer list whenever the job ID changes, and the old selection is cleared first
  ''' so it cannot outlive its job.
  ''' </summary>
  Public Sub JobID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        .AddedByUIDComboBox.SelectedValue = Nothing
        ' With no job ID the engineer combo becomes read-only and keeps an empty selection;
        ' otherwise it is enabled and filled from the engineers of that job.
        If .JobID.HasValue Then
          .AddedByUIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
          SCREENDATA.AddedByUIDComboBox_CACHEITEM = APSV.DataLayer.JobEngineer.Get(Nothing, .JobID)
          ' A failed lookup is turned into a ScreenDataException, so the catch below aborts and
          ' closes the screen instead of leaving an empty list.
          If SCREENDATA.AddedByUIDComboBox_CACHEITEM.Success = False Then
            Throw New ScreenDataException(SCREENDATA.AddedByUIDComboBox_CACHEITEM)
          Else
            ' The suppress flag is raised only while Initialize fills the list, so code that
            ' checks it can ignore events caused by loading rather than by the user.
            WFSV.IsSuppressEvents = True
            ' The combo's value comes from the engineer UID and its text from the engineer's
            ' display name.
            .AddedByUIDComboBox.Initialize(SCREENDATA.AddedByUIDComboBox_CACHEITEM.Data, MIRELIA.Common.DAL.Silos.JobEngineer.Fields.EngineerUID, MIRELIA.Common.DAL.Silos.JobEngineer.Fields.EngineerUserDisplayName)
            WFSV.IsSuppressEvents = False
          End If
        Else
          .AddedByUIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Follows the same pattern as the job handler, but loads the previous issues for the selected
  ''' machine into the previous-issue combo.
  ''' </summary>
  Public Sub MachineID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        .PrevIssueIDComboBox.SelectedValue = Nothing
        If .MachineID.HasValue Then
          .PrevIssueIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
          ' The extra True argument is passed through to the issue list query.
          SCREENDATA.PrevIssueIDComboBox_CACHEITEM = APSV.DataLayer.Issue_SimpleList.Get(Nothing, .MachineID, True)
          If SCREENDATA.PrevIssueIDComboBox_CACHEITEM.Success = False Then
            Throw New ScreenDataException(SCREENDATA.PrevIssueIDComboBox_CACHEITEM)
          Else
            WFSV.IsSuppressEvents = True
            ' The combo's value is the issue ID and its shown text is the full issue title.
            .PrevIssueIDComboBox.Initialize(SCREENDATA.PrevIssueIDComboBox_CACHEITEM.Data, MIRELIA.Common.DAL.Silos.Issue_SimpleList.Fields.IssueID, MIRELIA.Common.DAL.Silos.Issue_SimpleList.Fields.IssueFullTitle)
            WFSV.IsSuppressEvents = False
          End If
        Else
          .PrevIssueIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Each simple change handler from here on does two steps in a fixed order. IsDirty is set before
  ''' the refresh because Main_RefreshControlPermissions reads it first, and that value decides
  ''' whether Save is enabled.
  ''' </summary>
  Public Sub ActionDetailsTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Entry)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  Public Sub ActionPriorityIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Entry)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  Public Sub IssueDetailsTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Entry)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  Public Sub IssueTitleTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Entry)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  Public Sub Close_IssueCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Entry)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  Public Sub AddedByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Entry)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' In addition to marking the screen dirty, this handler calls the screen's custom method for the
  ''' previous-issue choice.
  ''' </summary>
  Public Sub PrevIssueIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Entry)
        _cfg.CustomMethodResult = _cfg.CustomMethods.PrevIssueIDComboBox_SelectedValueChanged(sender, e)
        ' A custom result flagged as a screen data exception aborts the screen. Otherwise any
        ' message it carries is only shown to the user.
        If _cfg.CustomMethodResult.IsScreenDataException Then
          Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
        Else
          If _cfg.CustomMethodResult.HasMessage Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub

  'Main_RefreshContropermission method
  '- is used to create the overall screen data state to get the most updated values of the control fields based on user action
  '- is being observed by all property changes and all control specific user interaction
  '- alike with refresh state, it cannot change security/permission settings of the control
  Public Sub Main_RefreshControlPermissions(userInteractionType As CloudStreet.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

    Dim currentSaveCancelPermission As PermissionType
    Dim currentDefaultPermission As PermissionType

    With _cfg.Fields
      ' The dirty flag is read once here, and that single value drives both the Save and the
      ' Cancel logic below.
      Dim isDirtyBefore As Boolean = _cfg.DataBinder.IsDirty
      Dim isScreenValid As Boolean = True
      If Not Main_IsValid() Then
        isScreenValid = False
      End If

      ' The cached flag and the two local permissions are updated only when the dirty state
      ' differs from the value seen on the previous call.
      If isDirtyBefore = RefreshControlPermissions_Cached_IsDirty Then
      Else
        RefreshControlPermissions_Cached_IsDirty = isDirtyBefore

        If isDirtyBefore Then
          currentSaveCancelPermission = PermissionType.ReadOnly
          currentDefaultPermission = PermissionType.Disabled

        Else
          currentSaveCancelPermission = PermissionType.Enabled
          currentDefaultPermission = PermissionType.Enabled
        End If

      End If

      'MAIN SAVE BUTTON
      If isDirtyBefore AndAlso isScreenValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      End If

      'MAIN CANCEL BUTTON
      If Not isDirtyBefore Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      ' Cancel stays enabled whatever the dirty or valid state.
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled

    End With
  End Sub

  ''' <summary>
  ''' The only rule checked is that an action priority is selected; a Nothing selection returns
  ''' False and so keeps Save disabled.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    With _cfg.Fields

      'Action Priority ID
      If .ActionPriorityIDComboBox.SelectedValue Is Nothing Then
        Return False
      End If

      Return True
    End With
  End Function
  ''' <summary>
  ''' Holds the dirty value seen by the last refresh, and it starts as False.
  ''' </summary>
  Dim RefreshControlPermissions_Cached_IsDirty As Boolean
  Protected Function GetState() As State

    With _cfg.Fields

      ' The arguments are positional: not having an action ID, having an action ID, and having an
      ' issue ID.
      Dim newState = New State(Not .ActionID.HasValue _
                            , .ActionID.HasValue _
                            , .IssueID.HasValue)


      Return newState

    End With
  End Function
  ''' <summary>
  ''' Works in three steps: reset each permission, mark fields read-only when the state requires it,
  ''' then apply. Applying before the state is set would show stale permissions.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        'Recalculate CurrentState
        _currentState = GetState()

        'Reset everything DISABLED
        .MainSaveButton.ControlPermissions.ResetState()
        .ActionPriorityIDComboBox.ControlPermissions.ResetState()
        .IssueDetailsTextBox.ControlPermissions.ResetState()
        .IssueTitleTextBox.ControlPermissions.ResetState()

        ' When an issue ID is present, the priority, issue details and issue title are all made
        ' read-only, so the existing issue's data cannot be edited here.
        If _currentState.HasIssueID Then
          .ActionPriorityIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasIssueID Then
          .IssueDetailsTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If
        If _currentState.HasIssueID Then
          .IssueTitleTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
        End If

        'Apply permissions
        .ActionPriorityIDComboBox.ControlPermissions.ApplyPermissionType()
        .IssueDetailsTextBox.ControlPermissions.ApplyPermissionType()
        .IssueTitleTextBox.ControlPermissions.ApplyPermissionType()
        ' The save button is reset and applied, but its state permission is never set in this
        ' method.
        .MainSaveButton.ControlPermissions.ApplyPermissionType()

      End With

    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As System.Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Each stage can stop the save early: the permission check, the binder's pre-save, then the
  ''' custom pre-save. Only after all of them does the binder save run.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim preSaveSuccess As Boolean = True
    Dim mainSaveSuccess As Boolean = True

    Dim showResultsGrid As Boolean = False

    With _cfg.Fields
      'Return immediately if Save permission is not Enabled
      If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

      'Exceptional Data Binding validations. Save would NOT proceed if failed
      If Not _cfg.DataBinder.Main_PreSave Then Exit Sub

      'Allow Custom Validations &/or Data Binding
      Try
        ' An exception thrown by custom pre-save code is logged and ends the save quietly, without
        ' setting the abort-and-close state.
        _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
        If Not _cfg.CustomMethodResult.Success Then
          If _cfg.CustomMethodResult.HasMessage Then
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
          End If
          Exit Sub
        End If
      Catch ex As Exception
        MainForm.LogCustomMethodException(ex)
        Exit Sub
      End Try

      'Main Save (ProcResult)
      mainSaveSuccess = _cfg.DataBinder.Main_Save()
      ' A successful save is the only case in which post-save work runs.
      If mainSaveSuccess Then
        showResultsGrid = True
      End If

      'Results/Status Messaging &/or Close/Reset Form
      If mainSaveSuccess And preSaveSuccess Then
        If _cfg.IsCloseOnSave Then
          ' Setting DialogResult on a dialog form closes it once the handler returns, so the later
          ' steps of this method still run first.
          _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
        End If
      End If

      'PostSave - flushing out pre-save values, etc
      If showResultsGrid Then
        ' Post-save runs after the dialog result is set, so a failure to close the issue is
        ' reported but does not stop the dialog from closing.
        _cfg.BusinessLogic.Main_PostSave()
      End If

      'Reset form only if no errors
      If mainSaveSuccess And preSaveSuccess Then
        ' After a good save the screen is reinitialised when reset is requested or when it is not
        ' closing. Clearing IsInitialised first lets Refresh rebuild it as new.
        If _cfg.IsResetOnSave OrElse Not _cfg.IsCloseOnSave Then
          _cfg.IsInitialised = False
          _cfg.Refresh()
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Only sets the dialog result to Cancel, and does nothing here about unsaved edits.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields

      _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel

    End With
  End Sub
  ''' <summary>
  ''' Returns True when the close-issue box is unchecked. Otherwise it runs the issue close
  ''' procedure for the current issue ID.
  ''' </summary>
  Friend Function Main_PostSave() As Boolean
    With _cfg.Fields

      ' anything except closing the issue is NOT saved !!
      If Not .Close_IssueCheckBox.IsChecked Then
        Return True
      End If

      Dim behaviourSuccess As Boolean = True
      ' close the issue 
      Dim closeIssueResult As ProcResult = APSV.DataLayer.Issue_Close.Execute(.IssueID)
      ' On failure, only non-validation errors are logged, the user message is always shown, and
      ' False is returned.
      If Not closeIssueResult.Success Then
        behaviourSuccess = False
        If closeIssueResult.IsNotValidation Then
          MainForm.LogScreenProcResultError(closeIssueResult)
        End If
        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(closeIssueResult.UserErrorMessage())
      End If
      Return behaviourSuccess

    End With
  End Function

End Class
End Namespace
