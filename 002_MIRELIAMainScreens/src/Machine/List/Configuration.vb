Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers

Namespace Machine.List

''' <summary>
''' Owns the parts of the machine list screen (Fields, DataBinder, BusinessLogic, Controller, View)
''' and decides when filters are reset, when results show and where focus goes.
''' </summary>
Public Class Configuration
   Inherits CloudStreet.WinForms.Base.Configuration

#Region " Private Variables "
   Private _view As View
   Private _dataBinder As DataBinder
   Private _businessLogic As BusinessLogic
   Private _controller As Controller
#End Region

#Region " Public Variables "
   Public Property IsInitialised As Boolean = False
   Public Property IsFilterButtonClicked As Boolean = False

   Public Property SpawnParameters As SpawnParameters
#End Region

#Region " Private Properties "
#End Region

#Region " Internal Properties "
   Friend ReadOnly Property Screen() As Object
      Get
         ' The content panel, found by id. IsCancelButtonActive and SelectNextControl both depend
         ' on it.
         Return CType(Me.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), Object)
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
         Return CType(_fields, Fields)
      End Get
   End Property

   Friend ReadOnly Property IsCancelButtonActive() As Boolean
      Get
         ' Compares by control name, so this only works while the cancel button keeps the name
         ' "CancelButton".
         Return Screen.ActiveControl.Name = "CancelButton"
      End Get
   End Property
#End Region

#Region " Public Methods "
   ''' <summary>
   ''' Parts are created once and reused on later calls. Fields and BusinessLogic must exist before
   ''' Controller, because its constructor attaches Fields events to BusinessLogic handlers.
   ''' Creating each part only once also stops those handlers from being attached twice.
   ''' </summary>
   Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
      ' Resetting this makes the next Refresh take the first-time path, which clears the filters
      ' and reloads them from the spawn parameters.
      IsInitialised = False

      ClearAbortAndClose()
      ScreenTitle = "Machines"

      Try
         If _fields Is Nothing Then _fields = New Fields(Me)
         If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
         If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
         If _controller Is Nothing Then _controller = New Controller(Me)
         If _view Is Nothing Then _view = New View(Me)

         Fields.Tabs.SelectDefaultTab(True)

         _view.Initialise()
      Catch ex As MIRELIA.Common.Structures.ScreenDataException
         SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
         SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
         ' Either catch sets the abort flag, so any failure during setup is reported here as a
         ' critical screen error.
         If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
      End Try
   End Sub

   Public Overrides Sub ApplyInitialPermissions()
      With Fields
         .AddSalesOrderButton.ControlPermissions.ApplyPermissionType()

         .ExportMachineReportButton.ControlPermissions.ApplyPermissionType()
         .ExportMachineExportReportButton.ControlPermissions.ApplyPermissionType()

         .GridTab.ControlPermissions.ApplyPermissionType() '1st time not working - maybe because the visibility of the parent item (tabitem panel) is not set until control is selected

         .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType()
         .OrderNoFilterTextBox.ControlPermissions.ApplyPermissionType()
         .DBSearchTextFilterTextBox.ControlPermissions.ApplyPermissionType()
      End With
   End Sub

   ''' <summary>
   ''' Refresh runs while IsInitialised is still False, so it takes the first-time filter path. The
   ''' flag is set only after that run.
   ''' </summary>
   Public Overrides Sub ShowScreen()
      Fields.Tabs.SuspendDrawing()

      ' Clear grid
      WFSV.IsSuppressEvents = True
      ' Events are suppressed so grid handlers do not fire while the cached data and grid rows are
      ' being cleared.
      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()
      WFSV.IsSuppressEvents = False

      ' Refresh the new screen
      Refresh()

      ' Mark screen as initialised and ready for interaction
      IsInitialised = True
   End Sub

   Public Overrides Sub Refresh()
      Try
         Fields.Tabs.SuspendDrawing()

         '================================
         ' Decides if we need to refresh:
         ' - if first time screen initiated
         ' - OR the data binder IsDirty flag had been set internally or externally
         ' - OR the filters have invalid values

         If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) _
         OrElse Not FILTER_PANEL_DATA.IsValid(Fields) _
         Then
            _dataBinder.RefreshMainFilters()
         End If


         '================================
         ' Decides if the screen should show any results yet

         ' Filter validation here makes sure that the user always has some filter selected.
         If Not DataBinder.Filters_IsValid _
         OrElse (Not SpawnParameters.HasSpawnCallValue AndAlso Not IsInitialised) _
         Then
            ' Do not show screen - Initial state when the user has not yet selected any filtering values
            IsContentShowing = False
            Fields.Tabs.SelectDefaultTab(False)
         Else
            ' A visible filter value passed in at spawn counts as a Filter click, so results show
            ' without the user pressing Filter. Nothing here resets the flag afterwards.
            If SpawnParameters.HasVisibleFilterSpawnCallValue Then
               IsFilterButtonClicked = True
            End If

            ' Valid filters alone do not show results. Content shows only once the Filter button
            ' has been clicked, or a visible spawn filter stood in for the click.
            IsContentShowing = IsFilterButtonClicked
         End If

         '================================
         ' Shows the screen with results based on filter values
         ' Runs business logic to fill/refresh data on screen
         ' Business logic also will show/hide specific tabs and/or controls 

         SetContentPanelVisibility(IsContentShowing)

         ' Only the "Grid" tab loads data, and only while content is showing. Any other tab name
         ' does nothing.
         Select Case Fields.Tabs.SelectedTab
            Case "Grid"
               If IsContentShowing Then
                  _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
               End If

            Case Else
               'error, invalid tab
         End Select

         ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL, Nothing).ResetScrollbars()


         '================================
         ' Refreshes the state based on user permissions and various logic
         ' Select initial control on screen

         _businessLogic.RefreshState()

         ' Runs after RefreshState so focus lands on a control whose permissions and state have
         ' already been applied.
         SelectInitialControl()


         '================================
         ' Check if the menu item row count require a refresh

         If APSV.IsRefreshMenuCount Then
            MainForm.RefreshMenuItems()
         End If


         '================================
         ' Collapses/expands filter panel if setting is on and if screen has hits

         If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
            ' Collapses only when results are showing and the setting is on. In every other case
            ' the filter panel is expanded.
            CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(IsContentShowing)
         Else
            CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(IsContentShowing)
         End If

      Catch ex As MIRELIA.Common.Structures.ScreenDataException
         SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
         SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
      Finally
         Fields.Tabs.ResumeDrawing()
         If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
      End Try
   End Sub

   Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
   End Function

   Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
      _businessLogic.KeyDown(key)
   End Sub

   Public Overrides Sub SelectNext()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectNext()
   End Sub

   Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then Fields.Tabs.SelectPrevious()
   End Sub

   Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
         InitialControl.Focus()
         InitialControl.Select()
      Else
         ' Select First Filter
         SelectFirstFilter()
      End If
   End Sub
#End Region

#Region " Internal Methods "
   Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
      ' With wrap on, moving past the last tab stop goes back to the first, and nested controls
      ' are included.
      Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
   End Sub

   Friend Sub SelectFirstFilter()
      ' The search starts from the collapse button, so focus goes to the first filter after it in
      ' tab order.
      CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL, Nothing), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
   End Sub

   Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)
      With Fields
         Dim panel As CloudStreet.WinForms.Layout.Panels.LayoutPanel = CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)

         ' If the content panel is not found, neither its visibility nor the collapse button
         ' changes.
         If panel IsNot Nothing Then
            panel.Visible = isVisible

            'if content is hidden then show the expand button and hide the collapse button to collapse/hide the filters
            If isVisible Then
               .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
            Else
               .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If
         End If
      End With
   End Sub
#End Region
End Class

End Namespace
