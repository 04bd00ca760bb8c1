' Configuration runs the issue list screen: Initialise creates its Fields, DataBinder,
' BusinessLogic, Controller and View once, passing itself to each so they share state through it.
' The Controller attaches control events to BusinessLogic handlers. ShowScreen clears the cached
' filter items and grid data, then calls Refresh. Refresh reloads filters when needed, decides
' whether content is shown, refreshes the grid tab, sets focus and collapses or expands the filter
' panel. Errors in Initialise and Refresh are recorded with SetAbortAndClose and then reported
' through MainForm.ScreenCriticalError.
Imports System.ComponentModel
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.ToolStripControls
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Screens
Imports CloudStreet.WinForms.Screens.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Issue.List
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration


    ''' <summary>
    ''' These helper objects stay Nothing until Initialise runs, and are then reused on later
    ''' Initialise calls.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#Region "  Events"

#End Region

#Region "  Public Properties"
    ''' <summary>
    ''' False from Initialise until the end of ShowScreen, so the first Refresh always reloads the
    ''' main filters.
    ''' </summary>
    Property IsInitialised() As Boolean = False
    ''' <summary>
    ''' Defaults to True. When the filters are valid, Refresh copies it into IsContentShowing, so
    ''' content shows unless this is set to False.
    ''' </summary>
    Public Property IsFilterButtonClicked() As Boolean = True

    Public Property SpawnParameters As SpawnParameters
#End Region

#Region "  Public Methods"

    Public Overrides Sub Initialise(ByVal spawnParameters As ISpawnParameters)
        ' ** Write any specific initialisation code to set the screen configuration
        ' and get the spawning parameters (only when we need some).
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

        IsInitialised = False

        ' Clears the abort state first, so the Finally check reflects only this run.
        ClearAbortAndClose()
        Me.ScreenTitle = "Issues"
        
        Try
            ' Order matters: the Controller constructor reads config.Fields and
            ' config.BusinessLogic, so both must exist before it. The Nothing checks stop
            ' re-initialisation from attaching the Controller's handlers a second time.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            Fields.Tabs.SelectDefaultTab(True)

            _view.Initialise()

        Catch dataException As ScreenDataException
            ' A ScreenDataException carries its own error type and user message. Any other
            ' exception is reported as ScreenUnhandledException with the exception attached.
            SetAbortAndClose(dataException.ErrorType, dataException.Message, Nothing, dataException.ParameterText, dataException.UserErrorMessage, Nothing)

        Catch ex As Exception
            SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            ' Runs on success and after either catch. The screen is reported only when one of the
            ' catches set the abort flag.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            ' The FilterPanelCollapseButton is not in this list; SetContentPanelVisibility sets
            ' its modal permission instead.
            .AddIssueButton.ControlPermissions.ApplyPermissionType()

            ' Tabs
            .GridTab.ControlPermissions.ApplyPermissionType()

            ' Filters
            .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
            .MachineIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .JobIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .IssueNumberFilterTextBox.ControlPermissions.ApplyPermissionType()
            .FilterIssueStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .ActionPriorityIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            .RegionIDFilterComboBox.ControlPermissions.ApplyPermissionType()

        End With
    End Sub

    Public Overrides Sub ShowScreen()

        Fields.Tabs.SuspendDrawing()

        ' Event suppression is switched on only while the caches and grid are cleared, and
        ' switched off again before Refresh runs.
        WFSV.IsSuppressEvents = True

        ' Clears the cached item of each combo box filter and of the grid. The
        ' ClientIDFilterSelector has no cache item cleared here.
        FILTER_PANEL_DATA.MachineID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.JobID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.FilterIssueStatusID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.ActionPriorityID_CACHEITEM = Nothing
        FILTER_PANEL_DATA.RegionID_CACHEITEM = Nothing

        Grid_DATA.CacheItem = Nothing
        Fields.Grid.Clear()
        WFSV.IsSuppressEvents = False

        ' Refresh runs while IsInitialised is still False, which forces RefreshMainFilters. The
        ' flag is set only afterwards.
        Refresh()
        IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()
            ' Filters are reloaded on first show, when the data binder is dirty, or when the
            ' filter panel data is not valid for the current Fields.
            If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                _dataBinder.RefreshMainFilters()
            End If

            ' Example: valid filters with IsFilterButtonClicked True give IsContentShowing True,
            ' so the grid is refreshed below. Invalid filters give False, the default tab is
            ' selected and the grid is left as it is.
            If Not _dataBinder.Filters_IsValid() Then
                ' If there is outstanding mandatory data then you MUST:
                '     - Hide the Filter/Grid/Object Panel controls
                '     - Set IsContentShowing to False
                IsContentShowing = False
                Fields.Tabs.SelectDefaultTab(False)
            Else
                IsContentShowing = IsFilterButtonClicked
            End If

            ' Shows or hides the Filter/Grid/Object Panel controls
            SetContentPanelVisibility(IsContentShowing)

            ' Only the "Grid" tab has refresh work; any other selected tab name does nothing here.
            Select Case Fields.Tabs.SelectedTab
                Case "Grid"
                    If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End Select

            ' Reset scrollbars on panels when screen is first displayed.
            ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()

            SelectInitialControl()

            ' Refresh the number of items displayed in the Region for the actions Menu items.
            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            ' The panel collapses only when content is showing and auto-collapse is set. In every
            ' other case it is expanded, with IsContentShowing passed along.
            If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                App.MainForm.CollapseFilterPanel(IsContentShowing)
            Else
                App.MainForm.ExpandFilterPanel(IsContentShowing)
            End If

        Catch dataException As ScreenDataException
            SetAbortAndClose(dataException.ErrorType, dataException.Message, Nothing, dataException.ParameterText, dataException.UserErrorMessage, Nothing)

        Catch ex As Exception
            SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

        Finally
            ' Drawing resumes even when an exception was caught.
            Fields.Tabs.ResumeDrawing()
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me, Nothing)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns a Layout Panel fully populated with child controls, formatted and ready for display on the Screen Window.
    ''' </summary>
    ''' <returns></returns>
    Public Overrides Function GetScreenView() As LayoutPanel
        ' Depends on Initialise having created _view.
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' The null checks make these calls do nothing until Fields and its Tabs exist.
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            ' Focuses and selects the stored initial control. Without one, focus falls back to the
            ' first filter.
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstFilter()
        End If
    End Sub
#End Region

#Region "  Private Properties"
    ''' <summary>
    ''' Declared without a type, so it returns Object. It is the content panel found by id.
    ''' </summary>
    Friend ReadOnly Property Screen()
        Get
            Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        End Get
    End Property

    Friend ReadOnly Property BusinessLogic() As BusinessLogic
        Get
            Return _businessLogic
        End Get
    End Property

    Friend ReadOnly Property DataBinder() As DataBinder
        Get
            Return _dataBinder
        End Get
    End Property

    Friend Shadows ReadOnly Property Fields() As Fields
        Get
            Return _fields
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive() As Boolean
        Get
            ' True only when the active control in the content panel is named "CancelButton".
            Return (Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

#End Region

#Region "  Private Methods"
    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        ' With wrap on, moving past the last tab-stop control returns to the first, and nested
        ' controls are included.
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        ' Starts from the collapse button and moves forward, so focus lands on the first tab-stop
        ' control after it in the expanded filter panel.
        CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Fields
            Dim contentPanel As LayoutPanel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            ' When the content panel is not found, nothing changes, including the collapse
            ' button's permission.
            If contentPanel Is Nothing Then Exit Sub
            contentPanel.Visible = isVisible

            ' A bit of a kludge, but the idea is to not allow pressing
            ' the Collapse button when the filter panel is already collapsed
            ' (or an equivalent situation for hidden panels in other screens, etc.)
            If isVisible Then
                ' The collapse button is enabled only while the content panel is visible, so it
                ' cannot be pressed while content is hidden.
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
        End With
    End Sub
#End Region

End Class

''' <summary>
''' Controller's only work is in its constructor: it routes control events to BusinessLogic
''' handlers. It must be built after Fields and BusinessLogic exist on the Configuration.
''' </summary>
Public Class Controller
    Public Sub New(ByVal config As Configuration)
        With config
            AddHandler .Fields.AddIssueButton.Click, AddressOf .BusinessLogic.ADDISSUEBUTTON_Click
            ' Grid button clicks and row double-clicks go to separate BusinessLogic handlers.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
            AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
            ' Every filter control's EnterKeyPressed is routed to FilterButton_Click, so pressing
            ' Enter in any filter works like the Filter button.
            AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.MachineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.MachineIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.JobIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.JobIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.IssueNumberFilterTextBox.TextChanged, AddressOf .BusinessLogic.IssueNumberFilterTextBox_TextChanged
            ' The issue number box handles both TextChanged and Leave, so it reacts while typing
            ' and again when focus leaves it.
            AddHandler .Fields.IssueNumberFilterTextBox.Leave, AddressOf .BusinessLogic.IssueNumberFilterTextBox_Leave
            AddHandler .Fields.IssueNumberFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterIssueStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterIssueStatusIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.FilterIssueStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ActionPriorityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionPriorityIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ActionPriorityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.RegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RegionIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.RegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

#Region "  General Events"
#End Region

        End With
    End Sub

#Region "  Private Events"
#End Region

End Class

End Namespace
