' Hosts the Issue Details screen. Initialise creates its Fields, DataBinder, BusinessLogic,
' Controller and View, reusing any that already exist. ShowScreen clears cached screen data and
' the action grid with events suppressed, then calls Refresh. Refresh reloads controls when
' needed, refreshes the Main tab grid and permissions, captions, subtitle, button state and focus.
' Failures in Initialise and Refresh are turned into the abort-and-close state and reported to the
' main form. State bundles add, edit and completed-date flags.
Option Explicit On

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.ActionBars
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Layout
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.TabControls
Imports CloudStreet.WinForms.Controls.Toolbars
Imports CloudStreet.WinForms.Controls.Treeviews
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports UserInteractionType = CloudStreet.WinForms.Constants.UserInteractionType

Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Imports Module_Cache = MIRELIA.Main.Modules.Cache

Namespace Issue.Details
Partial Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration

  ''' <summary>
  ''' Created on the first Initialise and kept afterwards, so a screen that is initialised again
  ''' reuses the same components and their event wiring.
  ''' </summary>
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

#Region "CONFIGURATION PROPERTIES"
  ''' <summary>
  ''' Stays False until ShowScreen has finished. While it is False, Refresh always reloads the
  ''' controls.
  ''' </summary>
  Public Property IsInitialised As Boolean = False
  
  Public Property [SpawnParameters] As SpawnParameters
#End Region

#Region "PARENT METHODS"
  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

    ' IsInitialised and the abort flag are reset so a reused screen starts clean. A stale abort
    ' flag would otherwise trigger the error report in Finally.
    Me.SpawnParameters = spawnParameters
    Me.IsInitialised = False
    
    'Reset these for single instance screens
    Me.ClearAbortAndClose()
    Me.ScreenTitle = "Issue Details"

    Try
      ' Order matters: the Controller constructor attaches handlers through Fields and
      ' BusinessLogic, so both must exist before it. The View is built last, from the finished
      ' parts.
      If Me._fields Is Nothing Then Me._fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If Me._view Is Nothing Then Me._view = New View(Me)

      ' A tab is selected before the view is built, so Refresh's Select Case on SelectedTab has a
      ' value.
      Me.Fields.Tabs.SelectDefaultTab(True)

      'Build the Screen Panel that holds the View
      _view.Initialise()

    Catch ex As ScreenDataException
      ' A ScreenDataException passes on its own error type and user message. Any other exception
      ' is reported as ScreenUnhandledException with the exception attached.
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      ' Runs whether or not an exception occurred, but the main form is told only when
      ' abort-and-close was set.
      If Me.IsAbortAndClose Then My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
    End Try

  End Sub

  ''' <summary>
  ''' Each data control and its label, the toolbar buttons, the Main tab and the Save button get
  ''' their permission type applied here. A control added to Fields needs its own line to be
  ''' covered.
  ''' </summary>
  Public Overrides Sub ApplyInitialPermissions()

    With Me.Fields
      .ActionPriorityIDComboBox.ControlPermissions.ApplyPermissionType()
      .ActionPriorityIDComboBox_Label.ControlPermissions.ApplyPermissionType()
      .AddedByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
      .AddedByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .AddedDateTimeTextBox.ControlPermissions.ApplyPermissionType()
      .AddedDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
      .ClientNameTextBox.ControlPermissions.ApplyPermissionType()
      .ClientNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CompletedByUserDisplayNameTextBox.ControlPermissions.ApplyPermissionType()
      .CompletedByUserDisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .CompletedDateTextBox.ControlPermissions.ApplyPermissionType()
      .CompletedDateTextBox_Label.ControlPermissions.ApplyPermissionType()
      .DueDateDatePicker.ControlPermissions.ApplyPermissionType()
      .DueDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
      .IssueDetailsTextBox.ControlPermissions.ApplyPermissionType()
      .IssueDetailsTextBox_Label.ControlPermissions.ApplyPermissionType()
      .IssueNumberTextBox.ControlPermissions.ApplyPermissionType()
      .IssueNumberTextBox_Label.ControlPermissions.ApplyPermissionType()
      .IssueStatusNameTextBox.ControlPermissions.ApplyPermissionType()
      .IssueStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
      .IssueTitleTextBox.ControlPermissions.ApplyPermissionType()
      .IssueTitleTextBox_Label.ControlPermissions.ApplyPermissionType()
      .MachineFullNameTextBox.ControlPermissions.ApplyPermissionType()
      .MachineFullNameTextBox_Label.ControlPermissions.ApplyPermissionType()

      'Toolbar permissions
      .DeleteButton.ControlPermissions.ApplyPermissionType()
      .AddIssueButton.ControlPermissions.ApplyPermissionType()
      .CloseIssueButton.ControlPermissions.ApplyPermissionType()
      .Main_AddIssueActionButton.ControlPermissions.ApplyPermissionType()


      'MAIN TAB
      .MainTab.ControlPermissions.ApplyPermissionType()
      .MainSaveButton.ControlPermissions.ApplyPermissionType()

    End With
  End Sub

  Public Overrides Sub ShowScreen()

    Me.Fields.Tabs.SuspendDrawing()

    'SUPPRESS ALL EVENT HANDLERS FROM FIRING
    WFSV.IsSuppressEvents = True


    'RESETS ALL COMBOXES WHERE CLEARDATA IS NOT REQUIRED
    SCREENDATA.CacheItem = Nothing

    'NB BIND THESE AS SOON AS WE HAVE A CACHEITEM


    SCREENDATA.ActionPriorityIDComboBox_CACHEITEM = Nothing
    ' Cached combo and grid data are dropped so the next load starts from fresh values rather than
    ' the previous issue's.
    IssueActionGrid_DATA.CacheItem = Nothing

    'CLEAR GRIDS
    Me.Fields.IssueActionGrid.Clear()

    WFSV.IsSuppressEvents = False

    ' IsInitialised is still False at this point, so Refresh always calls RefreshControls on this
    ' path.
    Refresh()

    ' Runs after Refresh so the controls already hold the loaded data.
    Me.DataBinder.SetControlInitialValues()

    ' From here on, Refresh reloads controls only when the binder is dirty or SCREENDATA is
    ' invalid.
    Me.IsInitialised = True

  End Sub

  Public Overrides Sub Refresh()

    Try

      Me.Fields.Tabs.SuspendDrawing()

      'Refresh the screen data.
      If Me.IsInitialised = False OrElse Me._dataBinder.IsDirty OrElse SCREENDATA.IsValid() = False Then
        ' Otherwise the bound controls keep their current values and only the grid, captions and
        ' state are refreshed.
        Me._dataBinder.RefreshControls()
      End If

      ' Set just before the Main tab branch, so the IsContentShowing check there always passes.
      Me.IsContentShowing = True

      'DYNAMIC CAPTIONS
      Me.Fields.CloseIssueButton.Caption = "Close Issue"
      ' The caption is reset to "Close Issue" on every refresh and only changed when
      ' Fields.IsComplete is True, so it follows the record after reopening.
      If Me.Fields.IsComplete = True Then Me.Fields.CloseIssueButton.Caption = "&Re-open Issue"

      ' Only the "Main" tab has work. Any other tab name falls through to the empty Case Else.
      Select Case Me.Fields.Tabs.SelectedTab
        Case "Main" '"Main"

          If Me.IsContentShowing Then Me._businessLogic.RefreshGrids_MainTab(Nothing, Nothing) 'Load grid data.

          'Refresh the control permissions.
          Me._businessLogic.Main_RefreshControlPermissions(UserInteractionType.Both, Nothing)

        Case Else

      End Select

      'SET SUBTITLE CORRECTLY
      Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

      'Set the button states based on record state.
      Me._businessLogic.RefreshState()

      'Set the default control for this tab.
      Me.SelectInitialControl()

      'Adds/removes the marker for screens that have changed.
      Me._businessLogic.ApplyTrafficLight()

      'Refresh the Main form
      If APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
    Catch ex As ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
    Catch ex As Exception
      SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
    Finally
      Me.Fields.Tabs.ResumeDrawing()
      ' Drawing is always resumed, balancing the SuspendDrawing at the start even on failure. On
      ' abort, the dirty flag is cleared and permissions reapplied before the main form is told.
      If Me.IsAbortAndClose Then Me.DataBinder.IsDirty = False : Me.BusinessLogic.Main_RefreshControlPermissions(UserInteractionType.Both, Nothing) : My.Forms.MainForm.ScreenCriticalError(Me, Nothing)
    End Try

  End Sub

  Public Overrides Function GetScreenView() As LayoutPanel
    ' The View is only created by Initialise. Calling this before Initialise dereferences Nothing.
    Return Me._view.CreateScreen()
  End Function

  Public Overrides Sub [KeyDown](ByVal key As System.Windows.Forms.KeyEventArgs)
    'Call the class-level handlers.
    Me._businessLogic.KeyDown(key)
  End Sub

  Public Overrides Sub SelectNext()

    ' The guard makes tab navigation a no-op when called before Initialise has created Fields.
    If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectNext()

  End Sub

  Public Overrides Sub SelectPrevious()
    If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then Me.Fields.Tabs.SelectPrevious()
  End Sub

  Public Overrides Sub SelectInitialControl()
    ' Falls back to the first tab-stop control on the content panel when no InitialControl is set.
    If Me.InitialControl IsNot Nothing Then Me.InitialControl.Focus() : InitialControl.Select() Else Me.SelectFirstControl()
  End Sub

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    ' wrap is True, so moving past the last control cycles back to the first.
    Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstControl()
    Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
    ' If focus lands on a NonMaskedTextBox, its text selection is reset.
    If TypeOf (Me.Screen.ActiveControl) Is NonMaskedTextBox Then DirectCast(Me.Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
  End Sub

#End Region

#Region "FIELDS"
  ''' <summary>
  ''' Typed as Object, so members such as ActiveControl and SelectNextControl are resolved at run
  ''' time. The content panel is looked up on every access.
  ''' </summary>
  Friend ReadOnly Property Screen() As Object
    Get
      'If the tab has been selected then need to find the screen by index (which is the tab index).
      Return Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
    End Get
  End Property

  Friend ReadOnly Property BusinessLogic() As BusinessLogic
    Get
      Return Me._businessLogic
    End Get
  End Property
  Friend ReadOnly Property DataBinder() As DataBinder
    Get
      Return Me._dataBinder
    End Get
  End Property
  Friend ReadOnly Property Fields() As Fields
    Get
      Return Me._fields
    End Get
  End Property
  Friend ReadOnly Property IsCancelButtonActive() As Boolean
    Get
      ' True only when the focused control's Name is exactly "CancelButton".
      Return (Me.Screen.ActiveControl.Name = "CancelButton")
    End Get
  End Property
#End Region

End Class

''' <summary>
''' Immutable flags, settable only through the constructor.
''' </summary>
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean
  Public ReadOnly Property HasCompletedDate As Boolean
  Public Sub New(Add As Boolean, Edit As Boolean, HasCompletedDate As Boolean)
    Me.Add = Add
    Me.Edit = Edit
    Me.HasCompletedDate = HasCompletedDate
  End Sub
End Structure
End Namespace
