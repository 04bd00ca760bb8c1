Imports MIRELIA.Main.Screens.Timesheet.List.Fields

Namespace Timesheet.List
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Public Property IsInitialised As Boolean = False
    Public Property IsFilterButtonClicked As Boolean = True
    Public Property SpawnParameters As SpawnParameters

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

#Region " FIELDS "
    Friend ReadOnly Property Screen
        Get
            Return MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return (Me.Screen.ActiveControl.Name = "CancelButton")
        End Get
    End Property

#End Region

#Region " INITIALISE "
    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        Me.SpawnParameters = spawnParameters

        Me.IsInitialised = False

        MyBase.ClearAbortAndClose()
        MyBase.ScreenTitle = "Timesheets"
        Try
            If (_fields Is Nothing) Then _fields = New Fields(Me)
            If (Me._dataBinder Is Nothing) Then Me._dataBinder = New DataBinder(Me)
            If (Me._businessLogic Is Nothing) Then Me._businessLogic = New BusinessLogic(Me)
            If (Me._controller Is Nothing) Then Me._controller = New Controller(Me)
            If (Me._view Is Nothing) Then Me._view = New View(Me)

            Me.Fields.Tabs.SelectDefaultTab(True)

            Me._view.Initialise()

            ' /////////////////////////////////////////////////////////////////////////////////////////////////////////////
            ' Warning!!! Do NOT edit below here.  These come last and are necessary.
            ' ===================================
        Catch scrnDataException As Common.Structures.ScreenDataException
            MyBase.SetAbortAndClose(scrnDataException.ErrorType,
                                scrnDataException.Message,
                                Nothing,
                                scrnDataException.ParameterText,
                                scrnDataException.UserErrorMessage)
        Catch ex As Exception
            MyBase.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            If (MyBase.IsAbortAndClose) Then
                My.Forms.MainForm.ScreenCriticalError(Me, , "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.List\Configuration.vb", "Initialise")
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Me.Fields
            Me.Fields.AddTimesheetButton.ControlPermissions.ApplyPermissionType()
            Me.Fields.GridTab.ControlPermissions.ApplyPermissionType()
            Me.Fields.ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
            Me.Fields.MachineIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.JobNumberFilterTextBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.EngineerUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            Me.Fields.FromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
            Me.Fields.ToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
        End With

    End Sub

#End Region

#Region " SHOW SCREEN & REFRESH "

    Public Overrides Sub ShowScreen()

        Me.Fields.Tabs.SuspendDrawing()    ' Suspend drawing until all tab processing is complete.

        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
        '
        ' Clear all caches
        '
        MIRELIA.Main.Screens.Timesheet.List.FILTER_PANEL_DATA.MachineID_CACHEITEM = Nothing
        MIRELIA.Main.Screens.Timesheet.List.FILTER_PANEL_DATA.EngineerUID_CACHEITEM = Nothing
        MIRELIA.Main.Screens.Timesheet.List.Grid_DATA.CacheItem = Nothing

        Me.Fields.Grid.Clear()

        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False

        Me.Refresh()

        Me.IsInitialised = True

    End Sub

    Public Overrides Sub Refresh()
        Try
            Me.Fields.Tabs.SuspendDrawing()

            ' Just a precaution.  First time through, Initialise will be called first.  However, if
            '   this was called a second time, everything must be re-initialised.
            '
            If (Not Me.IsInitialised OrElse Me._dataBinder.IsDirty) OrElse
                    (Not FILTER_PANEL_DATA.IsValid(Me.Fields)) Then
                Me._dataBinder.RefreshMainFilters()
            End If

            ' 
            ' Check for required data, display error and stop.
            '
            If Not Me._dataBinder.Filters_IsValid Then
                MyBase.IsContentShowing = False
                Me.Fields.Tabs.SelectDefaultTab()

            Else ' All required data is present and the content panel can be shown.
                MyBase.IsContentShowing = Me.IsFilterButtonClicked
            End If

            '
            ' Set content panel visibility
            '
            Me.SetContentPanelVisibility(MyBase.IsContentShowing)

            '
            ' On the Grid tab, refresh the grids when the content is showing.
            '
            Select Case Me.Fields.Tabs.SelectedTab
                Case "Grid"
                    If MyBase.IsContentShowing Then
                        Me._businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If
            End Select

            MyBase.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

            Me.SelectInitialControl()

            If Common.Helpers.APSV.IsRefreshMenuCount Then My.Forms.MainForm.RefreshMenuItems()
            If (MyBase.IsContentShowing) AndAlso (CloudStreet.WinForms.Settings.WFSV.IsAutoCollapseFilterPanel) Then
                CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(MyBase.IsContentShowing)
            Else
                CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(MyBase.IsContentShowing)
            End If

        Catch scrnDataException As Common.Structures.ScreenDataException
            MyBase.SetAbortAndClose(scrnDataException.ErrorType,
                                scrnDataException.Message,
                                Nothing,
                                scrnDataException.ParameterText,
                                scrnDataException.UserErrorMessage)
        Catch ex As Exception
            MyBase.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
        Finally
            Me.Fields.Tabs.ResumeDrawing()
            If (MyBase.IsAbortAndClose) Then
                My.Forms.MainForm.ScreenCriticalError(Me, , "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Timesheet\Timesheet.List\Configuration.vb", "Refresh")
            End If
        End Try
    End Sub
#End Region

#Region " VISUAL "

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        Return Me._view.CreateScreen()
    End Function

#End Region

#Region " KEY BOARD NAVIGATION "

    Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)

        Me._businessLogic.KeyDown(key)

    End Sub

    Public Overrides Sub SelectNext()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectNext()
        End If

    End Sub

    Public Overrides Sub SelectPrevious()
        If Me.Fields IsNot Nothing AndAlso Me.Fields.Tabs IsNot Nothing Then
            Me.Fields.Tabs.SelectPrevious()
        End If
    End Sub

    Public Overrides Sub SelectInitialControl()
        If (MyBase.InitialControl IsNot Nothing) Then
            MyBase.InitialControl.Focus()
            MyBase.InitialControl.Select()

        Else
            Me.SelectFirstFilter()

        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
        Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstFilter()
        Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).SelectNextControl(Me.Fields.FilterPanelCollapseButton, True, True, True, True)
    End Sub
#End Region

#Region " Filter Panel "

    Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
        With Me.Fields
            Dim contentPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
            If (contentPanel Is Nothing) Then Return

            contentPanel.Visible = isVisible
            ' 
            ' Set visibility of FILTER PANEL COLLAPSE BUTTON. Needed as the parent FILTER PANEL can not be
            '   used as that causes it to be invisible ALSO.
            '
            If (isVisible) Then
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

            Else ' Always hide the Filter Panel Collapse Button, it is only visible if sidebar is expanded.
                .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

            End If
        End With


    End Sub

#End Region

End Class
End Namespace
