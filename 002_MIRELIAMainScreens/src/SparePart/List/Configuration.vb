' Drives the spare parts list screen through its life. Initialise builds the parts once and picks
' the default tab. ShowScreen clears cached filter and grid data with events suppressed and then
' calls Refresh. Refresh decides whether filters are reloaded and whether the content panel and
' grid are shown. Cached rows live in the FILTER_PANEL_DATA and Grid_DATA modules, and failures in
' Initialise and Refresh are recorded with SetAbortAndClose and escalated to
' MainForm.ScreenCriticalError.
Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace SparePart.List

  ''' <summary>
  ''' Screen configuration for the spare parts list (after the parts list). It owns the view, data
  ''' binder, business logic and controller, and each of them is built against this instance.
  ''' </summary>
  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' IsFilterButtonClicked starts True, so content shows on the first Refresh as soon as the
    ''' filters are valid, without any button click.
    ''' </summary>
    Sub New()
      IsInitialised = False
      IsFilterButtonClicked = True
    End Sub
    Public Property IsInitialised As Boolean
    Public Property IsFilterButtonClicked As Boolean
    Public Property SpawnParameters As SpawnParameters

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      ' Callers must pass this namespace's SpawnParameters. The cast runs before the Try, so any
      ' other type raises out of Initialise instead of going through SetAbortAndClose.
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      IsInitialised = False
      ClearAbortAndClose()

      ScreenTitle = "Spare Parts"

      Try
        ' Each part is created once and reused on later Initialise calls. Fields is created first
        ' and the Controller after BusinessLogic. The remote servers Controller adds handlers to
        ' config.BusinessLogic in its constructor, so BusinessLogic has to exist before a
        ' controller is built.
        If _fields Is Nothing Then
          _fields = New Fields(Me)
        End If

        If _dataBinder Is Nothing Then
          _dataBinder = New DataBinder(Me)
        End If

        If _businessLogic Is Nothing Then
          _businessLogic = New BusinessLogic(Me)
        End If

        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If

        If _view Is Nothing Then
          _view = New View(Me)
        End If

        Fields.Tabs.SelectDefaultTab()

        _view.Initialise()

      Catch ex As Common.Structures.ScreenDataException
        ' A ScreenDataException carries its own error type and user message. Any other exception
        ' aborts as ScreenUnhandledException.
        SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
      Finally
        ' Runs on success too, so an abort recorded by either Catch reaches ScreenCriticalError
        ' before Initialise returns.
        If IsAbortAndClose() Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .AddSalesOrderButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()
        .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
        .MachineRangeIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .MachineIDFilterComboBox.ControlPermissions.ApplyPermissionType()
        .FromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .ToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
      End With
    End Sub
    Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()

      ' Cached filter items and the grid are cleared while events are suppressed, and Refresh runs
      ' only after suppression is lifted. Initialise left IsInitialised False, so this Refresh
      ' always reloads the main filters; IsInitialised becomes True only afterwards.
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

      FILTER_PANEL_DATA.MachineRangeID_CACHEITEM = Nothing
      FILTER_PANEL_DATA.MachineID_CACHEITEM = Nothing
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()

      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
      Me.Refresh()

      IsInitialised = True
    End Sub
    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()

        ' Filters are reloaded unless three things all hold: the screen is initialised, the binder
        ' is not dirty, and FILTER_PANEL_DATA.IsValid accepts the fields. Example: the Refresh
        ' called from ShowScreen runs with IsInitialised False and so reloads.
        If Not (IsInitialised = True AndAlso _dataBinder.IsDirty = False AndAlso FILTER_PANEL_DATA.IsValid(Fields) = True) Then
          _dataBinder.RefreshMainFilters()
        End If

        ' Invalid filters hide the content and fall back to the default tab. Valid filters show
        ' the content only when IsFilterButtonClicked is True.
        If Not _dataBinder.Filters_IsValid() Then
          IsContentShowing = False
          Fields.Tabs.SelectDefaultTab(False)
        Else
          IsContentShowing = IsFilterButtonClicked
        End If

        SetContentPanelVisibility(IsContentShowing)

        ' Only the Grid tab has content to load, and it loads only while the content is showing.
        Select Case Fields.Tabs.SelectedTab
          Case "Grid"
            If IsContentShowing = True Then
              _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If
        End Select

        ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

        SelectInitialControl()

        Common.Helpers.APSV.RefreshMenuCount(ScreenWindow.Name)

        ' Menu items are rebuilt only when IsRefreshMenuCount is True after RefreshMenuCount has
        ' run for this window.
        If Common.Helpers.APSV.IsRefreshMenuCount = True Then
          MainForm.RefreshMenuItems()
        End If

        ' The filter panel collapses only when content is showing and auto-collapse is switched
        ' on; otherwise it is expanded.
        If IsContentShowing = True AndAlso CloudStreet.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel Then
          CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If

      Catch ex As Common.Structures.ScreenDataException
        SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
      Finally
        ' Pairs with the SuspendDrawing at the top of the Try, so drawing resumes even when
        ' Refresh fails.
        Fields.Tabs.ResumeDrawing()
        If IsAbortAndClose() Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function
    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub
    Public Overrides Sub SelectNext()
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
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        SelectFirstFilter()
      End If
    End Sub
    ''' <summary>
    ''' Screen is typed Object, so this is a late-bound call, which compiles because Option Strict
    ''' is not on here. The flags mean forward as given, tab stops only, nested controls, and wrap
    ''' around.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, isForward As Boolean)
      With Screen
        .SelectNextControl(currentControl, isForward, True, True, True)
      End With
    End Sub
    Friend Sub SelectFirstFilter()
      ' Starts from the collapse button and moves to the next tab stop inside the expanded filter
      ' panel, wrapping, so focus lands on the first filter.
      With CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control)
        .SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
      End With
    End Sub
    Friend Sub SetContentPanelVisibility(isVisible As Boolean)
      With Fields
        Dim ctrl As Layout.Panels.LayoutPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

        ' Without a content panel this does nothing. Otherwise the filter collapse button follows
        ' the visibility: Enabled when the content is shown, Disabled when it is hidden.
        If ctrl Is Nothing Then Exit Sub

        ctrl.Visible = isVisible

        If isVisible = True Then
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
      End With
    End Sub

#Region "Properties"
    Friend ReadOnly Property Screen As Object
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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
        Return CType(_fields, Fields)
      End Get
    End Property
    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' Late-bound through Screen; True only when the focused control in the content panel is
        ' named "CancelButton".
        Return Screen.ActiveControl.Name = "CancelButton"
      End Get
    End Property
#End Region
  End Class
End Namespace
