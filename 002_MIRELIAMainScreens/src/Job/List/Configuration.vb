' Sets up and drives a "Service Calls" list screen with filters and a grid. Initialise must run
' first: it builds the fields, data binder, business logic, controller and view, and every other
' member uses them. ShowScreen clears the cached filter and grid data, then calls Refresh. Refresh
' reloads the filters when needed, decides whether the content panel shows, and refreshes the
' grid. Failures in Initialise and Refresh set the abort-and-close state, and the Finally blocks
' then report a critical error to the main form.
Imports CloudStreet
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Job.List
Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration
#Region "Properties and Fields"
  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller

  ''' <summary>
  ''' Stays False until ShowScreen completes; while False, Refresh always reloads the main filters.
  ''' </summary>
  Public Property IsInitialised As Boolean = False
  ''' <summary>
  ''' Starts True, so content shows on the first Refresh once the filters are valid.
  ''' </summary>
  Public Property IsFilterButtonClicked As Boolean = True

  Public Property SpawnParameters As SpawnParameters

  ''' <summary>
  ''' Returned as Object, so ActiveControl and SelectNextControl on it are resolved late-bound at
  ''' run time.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
    Get
      Return ScreenWindow.ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing)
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
      Return DirectCast(_fields, Fields)
    End Get
  End Property

  ''' <summary>
  ''' True only when the focused control is named exactly "CancelButton".
  ''' </summary>
  Friend ReadOnly Property IsCancelButtonActive As Boolean
    Get
      Return Screen.ActiveControl.Name = "CancelButton"
    End Get
  End Property
#End Region

#Region "Public Methods"

#Region "Constructor(s)"
  Public Sub New()
    MyBase.New()
  End Sub
#End Region

#Region "Initialisation"
  Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
    Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

    ' Reset so the next Refresh reloads the filters, even when Initialise runs again.
    IsInitialised = False

    ' Clears any earlier abort state, so the Finally block reacts only to failures raised during
    ' this call.
    ClearAbortAndClose()

    ScreenTitle = "Service Calls"

    Try
      ' Each collaborator is created once and kept across repeated Initialise calls. All are built
      ' before the tab selection and view initialisation below use them.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

      Fields.Tabs.SelectDefaultTab(True)

      _view.Initialise()

    Catch ex As ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)

    Finally
      ' Runs on success and failure alike; only a set abort state escalates to the main form.
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try

  End Sub
#End Region

#Region "Apply Permissions"
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .AddJobButton.ControlPermissions.ApplyPermissionType()
      .GridTab.ControlPermissions.ApplyPermissionType()

      .JobTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
      .MachineIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .JobNumberFilterTextBox.ControlPermissions.ApplyPermissionType()
      .JobStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .MinEngineerUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .MainRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()
      .FromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
      .ToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
    End With
  End Sub
#End Region

#Region "Show Screen"
  Public Overrides Sub ShowScreen()
    Fields.Tabs.SuspendDrawing()

    ' Events are suppressed while caches and the grid are cleared, so clearing does not fire
    ' handlers. They are re-enabled before Refresh so its changes do raise events. Drawing
    ' suspended above is resumed in Refresh's Finally block.
    WFSV.IsSuppressEvents = True

    ' Dropping the cache items makes the filter lists and grid fetch fresh data.
    FILTER_PANEL_DATA.JobTypeID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.MachineID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.JobStatusID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.MinEngineerUID_CACHEITEM = Nothing
    FILTER_PANEL_DATA.MainRegionID_CACHEITEM = Nothing

    Grid_DATA.CacheItem = Nothing

    Fields.Grid.Clear()

    WFSV.IsSuppressEvents = False

    Refresh()

    IsInitialised = True
  End Sub
#End Region

#Region "Refresh"
  Public Overrides Sub Refresh()
    Try
      Fields.Tabs.SuspendDrawing()


      ' Filters reload on first display, when the binder reports changes, or when the current
      ' filter panel values fail validation.
      If (Not IsInitialised OrElse _dataBinder.IsDirty) OrElse (Not FILTER_PANEL_DATA.IsValid(Fields)) Then
        _dataBinder.RefreshMainFilters()
      End If

      ' Invalid filters always hide the content and return to the default tab. Valid filters show
      ' the content only if IsFilterButtonClicked is set.
      If Not _dataBinder.Filters_IsValid Then
        IsContentShowing = False
        Fields.Tabs.SelectDefaultTab(False)
      Else
        IsContentShowing = IsFilterButtonClicked
      End If

      SetContentPanelVisibility(IsContentShowing)

      ' Only the Grid tab has content to load, and it loads only while the content panel is
      ' visible.
      Select Case Fields.Tabs.SelectedTab
        Case "Grid"
          If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
      End Select

      ScreenWindow.ScreenPanel.FindPanelById(FILTER_PANEL).ResetScrollbars()

      SelectInitialControl()

      If APSV.IsRefreshMenuCount Then
        MainForm.RefreshMenuItems()
      End If

      ' The filter panel collapses only when content shows and the auto-collapse setting is on; in
      ' every other case it is expanded.
      If (IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel) Then
        App.MainForm.CollapseFilterPanel(IsContentShowing)
      Else
        App.MainForm.ExpandFilterPanel(IsContentShowing)
      End If

    Catch ex As ScreenDataException
      SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)

    Catch ex As Exception
      SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)

    Finally
      ' Drawing is resumed even after an exception, so the tabs are not left frozen.
      Fields.Tabs.ResumeDrawing()
      If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
    End Try
  End Sub
#End Region

#Region "Get Screen View"
  Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
    Return _view.CreateScreen
  End Function
#End Region

#Region "Key Down"
  Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub
#End Region

#Region "Tab Cycle"
  Public Overrides Sub SelectNext()
    If (Fields IsNot Nothing) AndAlso (fields.Tabs IsNot Nothing) Then
      fields.Tabs.SelectNext()
    End If
  End Sub

  Public Overrides Sub SelectPrevious()
    If (Fields IsNot Nothing) AndAlso (fields.Tabs IsNot Nothing) Then
      fields.Tabs.SelectPrevious()
    End If
  End Sub
#End Region

  ''' <summary>
  ''' Focus goes to InitialControl when one is set; otherwise it falls back to the first filter
  ''' control.
  ''' </summary>
  Public Overrides Sub SelectInitialControl()
    If Me.InitialControl IsNot Nothing Then
      Me.InitialControl.Focus()
      Me.InitialControl.Select()
    Else
      SelectFirstFilter()
    End If
  End Sub
#End Region

#Region "Internal Methods"

  Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
    Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

  Friend Sub SelectFirstFilter()
    ' Searches forward from the collapse button inside the expanded filter panel. It takes tab
    ' stops only, includes nested controls and wraps around.
    DirectCast(ScreenWindow.ScreenPanel.FindPanelById(EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
  End Sub

  ''' <summary>
  ''' Does nothing when the dock has no content panel. The collapse button's modal permission
  ''' follows the panel's visibility.
  ''' </summary>
  Friend Sub SetContentPanelVisibility(isVisible As Boolean)
    With Fields

      Dim l_contentPanel As CloudStreet.WinForms.Layout.Panels.LayoutPanel = WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(WinForms.Constants.View.CONTENT_PANEL)

      If l_contentPanel Is Nothing Then Exit Sub

      l_contentPanel.Visible = isVisible
      If isVisible Then
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      Else
        ' it should be disabled otherwise it invokes DoCollapse even if content panel is not visible.
        .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

      End If
    End With
  End Sub
#End Region

End Class
End Namespace
