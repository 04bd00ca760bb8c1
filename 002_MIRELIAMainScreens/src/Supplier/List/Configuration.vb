' Configures and drives the supplier list screen. Initialise builds the Fields, DataBinder,
' BusinessLogic, Controller and View helpers once, each receiving this object. ShowScreen clears
' the filter and grid caches, runs Refresh, and only then marks the screen initialised. Refresh
' reloads filters as needed, decides content visibility from filter validity and
' IsFilterButtonClicked, refreshes the Grid tab, then reapplies permissions, focus and the filter
' panel state. BusinessLogic calls back into Refresh, SetContentPanelVisibility and the focus
' helpers. Errors are recorded with SetAbortAndClose and reported through ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports System.Windows.Forms
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures


Namespace Supplier.List


  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration


    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Public Property IsInitialised As Boolean
      Set(value As Boolean)
        _IsInitialised = value
      End Set
      Get
        Return _IsInitialised
      End Get
    End Property
    ''' <summary>
    ''' Stays False through Initialise and the first Refresh, so the filters and the grid reload
    ''' unconditionally. ShowScreen sets it True only after that Refresh.
    ''' </summary>
    Private _IsInitialised As Boolean = False

    Public Property IsFilterButtonClicked As Boolean
      Set(value As Boolean)
        _IsFilterButtonClicked = value
      End Set
      Get
        Return _IsFilterButtonClicked
      End Get
    End Property
    ''' <summary>
    ''' Starts True, so on first display valid filters show the grid without pressing Filter. Filter
    ''' edits and the Clear button set it to False.
    ''' </summary>
    Private _IsFilterButtonClicked As Boolean = True


    Public Property SpawnParameters As SpawnParameters
      Set(value As SpawnParameters)
        _SpawnParameters = value
      End Set
      Get
        Return _SpawnParameters
      End Get
    End Property
    Private _SpawnParameters As SpawnParameters


    ''' <summary>
    ''' Looked up from the screen panel by the content panel ID on every access. It is typed as
    ''' Object, so calls on it bind late.
    ''' </summary>
    Friend ReadOnly Property [Screen] As Object
      Get
        Return [ScreenWindow].ScreenPanel.FindPanelById(CONTENT_PANEL, Nothing)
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


    Friend Shadows ReadOnly Property Fields As Fields
      Get
        Return _fields
      End Get
    End Property


    Friend ReadOnly Property IsCancelButtonActive As Boolean
      Get
        ' True only when the content panel's focused control is named CancelButton.
        Return [Screen].ActiveControl.Name = "CancelButton"
      End Get
    End Property


    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)

      'NOTE - Modify this line to convert the spawn parameters passed to the constructor function, so that parameters can be used in other constructor functions

      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

      ' Reset so that the following ShowScreen and Refresh load every cache again.
      IsInitialised = False

      ClearAbortAndClose()
      ScreenTitle = "Suppliers"

      Try

        '===================================  START EDITABLE SECTION ========================================================



        'NOTE - Modify this section to add business initialisation logic
        '       e.g. access fields throughout configuration, specifying PUBLIC properties that provide INDIRECT access

        If _fields Is Nothing Then _fields = New Fields(Me)
        ' Helpers are created only when missing, so a repeated Initialise reuses the existing
        ' instances. Fields is created before the others.
        If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
        If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
        If _controller Is Nothing Then _controller = New Controller(Me)
        If _view Is Nothing Then _view = New View(Me)

        Me.Fields.Tabs.SelectDefaultTab(True)

        'Create View
        _view.Initialise()


        '=====================================  END EDITABLE SECTION ========================================================

      Catch sDEx As ScreenDataException 'Quite a raw error has occurred getting screen data

        ' Errors are only recorded here; the Finally block reports them through
        ' ScreenCriticalError when an abort was set.
        SetAbortAndClose(sDEx.ErrorType, sDEx.Message, Nothing, sDEx.ParameterText, sDEx.UserErrorMessage, Nothing)

      Catch ex As Exception

        SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

      Finally

        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

      End Try

    End Sub


    ''' <summary>
    ''' Applies the initial permissions for the add button, the grid tab and both filter controls.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()


      With Me.Fields

        .AddSupplierButton.ControlPermissions.ApplyPermissionType()
        .GridTab.ControlPermissions.ApplyPermissionType()

        'FilterPanel

        .MainRegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    Public Overrides Sub ShowScreen()


      '=====================================  START EDITABLE SECTION ========================================================

      Me.Fields.Tabs.SuspendDrawing()
      ' Event suppression covers only the cache clearing and the grid clear; it is switched off
      ' again before Refresh runs.
      WFSV.IsSuppressEvents = True


      'FilterPanel

      Filter_Panel_DATA.MainRegionID_CACHEITEM = Nothing


      Grid_DATA.CacheItem = Nothing

      Me.Fields.Grid.Clear()

      WFSV.IsSuppressEvents = False


      ' With both caches cleared and IsInitialised still False, this Refresh reloads the filters
      ' and the grid. Its Finally block resumes drawing.
      Refresh()

      IsInitialised = True

      '===================================  END EDITABLE SECTION ========================================================

    End Sub

    Public Overrides Sub Refresh()

      Try

        '=====================================  START EDITABLE SECTION ========================================================


        Me.Fields.Tabs.SuspendDrawing()

        ' Filters reload when the screen is not initialised, when the binder is dirty, or when the
        ' filter cache check fails. For example, with IsInitialised True, a clean binder and a
        ' live cache, the reload is skipped.
        If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not Filter_Panel_DATA.IsValid(Fields) Then _dataBinder.RefreshMainFilters()

        'VALIDATION CHECK
        If Not _dataBinder.Filters_IsValid Then

          ' Invalid filters always hide the content and return to the default tab, whatever
          ' IsFilterButtonClicked holds.
          IsContentShowing = False
          Me.Fields.Tabs.SelectDefaultTab(False)

        Else

          ' With valid filters, content shows only when the flag is set: after Filter is pressed,
          ' or on first display, where the flag starts True.
          IsContentShowing = IsFilterButtonClicked

        End If

        SetContentPanelVisibility(IsContentShowing)


        ' Only the Grid tab is refreshed, and only while the content is showing.
        Select Case Fields.Tabs.SelectedTab
          Case "Grid"
            If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)

        End Select


        [ScreenWindow].ScreenPanel.FindPanelById(FILTER_PANEL, Nothing).ResetScrollbars()


        _businessLogic.RefreshState()

        SelectInitialControl()

        If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

        ' The filter panel auto-collapses only when results are showing and the setting allows it;
        ' otherwise it is expanded.
        If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
          App.MainForm.CollapseFilterPanel(IsContentShowing)
        Else
          App.MainForm.ExpandFilterPanel(IsContentShowing)
        End If


        '=====================================  END EDITABLE SECTION ==========================================================

      Catch sDEx As ScreenDataException 'Quite a raw error has occurred getting screen data

        SetAbortAndClose(sDEx.ErrorType, sDEx.Message, Nothing, sDEx.ParameterText, sDEx.UserErrorMessage, Nothing)

      Catch ex As Exception

        SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

      Finally
        ' Drawing resumes even when an error was recorded.
        Me.Fields.Tabs.ResumeDrawing()

        If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)

      End Try

    End Sub


    Public Overrides Function GetScreenView() As LayoutPanel


      Return _view.CreateScreen()


    End Function

    Public Overrides Sub [KeyDown](ByVal [key] As KeyEventArgs)

      _businessLogic.KeyDown([key])

    End Sub


    Public Overrides Sub SelectNext()

      ' Fields is Nothing before Initialise, so tab navigation does nothing until then.
      If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Me.Fields.Tabs.SelectNext()

    End Sub

    Public Overrides Sub SelectPrevious()

      If Not Fields Is Nothing AndAlso Not Fields.Tabs Is Nothing Then Me.Fields.Tabs.SelectPrevious()

    End Sub


    Public Overrides Sub SelectInitialControl()

      If Not InitialControl Is Nothing Then

        InitialControl.Focus()
        InitialControl.Select()

      Else

        ' Without an InitialControl, focus falls back to the first filter.
        SelectFirstFilter()

      End If

    End Sub


    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

      ' Moves to the next tab-stop control, searching nested containers and wrapping past the last
      ' one.
      [Screen].SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

    End Sub


    Friend Sub SelectFirstFilter()

      ' Starting from the collapse button puts focus on the first tab-stop control after it in the
      ' expanded filter panel.
      CType([ScreenWindow].ScreenPanel.FindPanelById(EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)

    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

      With Me.Fields

        Dim contentLayoutPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CONTENT_PANEL)

        ' If the dock has no content panel, nothing is changed, including the collapse button.
        If contentLayoutPanel Is Nothing Then Exit Sub

        contentLayoutPanel.Visible = isVisible

        ' The collapse button is enabled only while the content is visible.
        If isVisible Then

          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled


        Else

          .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

        End If

      End With

    End Sub

  End Class
End Namespace
