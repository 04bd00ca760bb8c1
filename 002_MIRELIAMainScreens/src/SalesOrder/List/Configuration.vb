' Builds and drives the order list screen. Initialise creates the shared Fields, DataBinder,
' BusinessLogic, Controller and View objects once, handing each this configuration so they can
' reach one another through its properties. ShowScreen clears cached filter selections and grid
' data, then calls Refresh. Refresh reloads filters when needed, uses filter validity to decide
' whether the content panel shows, loads the grid for the Grid tab, and sets focus and the filter
' panel state. Errors in Initialise or Refresh become an abort-and-close state that reports a
' critical screen error, and navigation and key presses are passed on to the tabs and
' BusinessLogic.
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.DataBinding
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Layout.Panels

Namespace SalesOrder.List
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region " Member Objects "

        ''' <summary>
        ''' These five collaborators are built once in Initialise and reused on later calls, because
        ''' each creation is guarded by an Is Nothing check.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

#End Region

#Region " Properties "

        ''' <summary>
        ''' Stays False until the first ShowScreen finishes, so the Refresh inside ShowScreen always
        ''' reloads the main filters.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Starts True, so valid filters show the content without a Filter click; Refresh copies
        ''' this value into IsContentShowing when the filters pass.
        ''' </summary>
        Public Property IsFilterButtonClicked As Boolean = True
        Public Property SpawnParameters As SpawnParameters

        ''' <summary>
        ''' Typed as Object, so members such as ActiveControl and SelectNextControl are resolved at
        ''' run time against the content panel found by its id.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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

        ''' <summary>
        ''' True only when the focused control in the content panel is named exactly "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property

#End Region

#Region " Initialise "

        Public Overrides Sub Initialise(ByVal parameters As ISpawnParameters)

            Me.SpawnParameters = parameters

            IsInitialised = False

            ' Clears any abort state left from an earlier run, so the Finally check reflects only
            ' this initialisation.
            ClearAbortAndClose()

            ScreenTitle = "Orders"

            Try
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' Controller must be created after Fields and BusinessLogic, because its
                ' constructor attaches control events from Fields to handlers on BusinessLogic.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)

                Fields.Tabs.SelectDefaultTab(True)

                _view.Initialise()

            Catch ex As Structures.ScreenDataException
                ' A screen data exception passes on its own error type, message, parameter text
                ' and user message; any other exception uses the fixed code 19 with the exception
                ' attached.
                SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(19, , ex)
            Finally
                ' Runs after either catch, so a failed initialisation reports a critical screen
                ' error instead of carrying on.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

#End Region

#Region " Apply Initial Permissions "

        Public Overrides Sub ApplyInitialPermissions()

            With Fields

                .AddSalesOrderButton.ControlPermissions.ApplyPermissionType()

                .GridTab.ControlPermissions.ApplyPermissionType()

                .OrderTypeIDFilterComboBox.ControlPermissions.ApplyPermissionType()  'filters
                .ClientIDFilterSelector.ControlPermissions.ApplyPermissionType() 'filters
                .SupplierIDFilterSelector.ControlPermissions.ApplyPermissionType() 'filters
                .MachineIDFilterComboBox.ControlPermissions.ApplyPermissionType() 'filters
                .OrderStatusIDFilterComboBox.ControlPermissions.ApplyPermissionType() 'filters
                .FromDateFilterDatePicker.ControlPermissions.ApplyPermissionType()
                .ToDateFilterDatePicker.ControlPermissions.ApplyPermissionType()

            End With

        End Sub

#End Region

#Region " Show Screen "

        Public Overrides Sub ShowScreen()

            'hold off on the binding so the grids etc don't load
            Fields.Tabs.SuspendDrawing()
            ' Events are suppressed while the filter caches and grid are cleared, so handlers do
            ' not react to these resets.
            WFSV.IsSuppressEvents = True

            'clear the cache's so there's no filter info saved
            FILTER_PANEL_DATA.OrderTypeID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.MachineID_CACHEITEM = Nothing
            FILTER_PANEL_DATA.OrderStatusID_CACHEITEM = Nothing

            ' Setting the cache items to Nothing makes the screen use fresh filter and grid data
            ' rather than values kept from an earlier visit.
            Grid_DATA.CacheItem = Nothing

            Fields.Grid.Clear()

            WFSV.IsSuppressEvents = False

            ' IsInitialised is set only after this Refresh, so this first Refresh takes the filter
            ' reload branch.
            Refresh()

            IsInitialised = True

        End Sub

#End Region

#Region " Refresh Screen "

        Public Overrides Sub Refresh()

            Try
                Fields.Tabs.SuspendDrawing()


                ' Filters are reloaded on the first refresh, after unsaved binder changes, or when
                ' the cached filter data no longer matches the fields.
                If Not IsInitialised OrElse _dataBinder.IsDirty = True OrElse Not FILTER_PANEL_DATA.IsValid(Fields) Then
                    _dataBinder.RefreshMainFilters()
                End If

                ' Invalid filters hide the content and return to the default tab; valid filters
                ' show the content only if IsFilterButtonClicked is set.
                If Not _dataBinder.Filters_IsValid() Then
                    IsContentShowing = False

                    Fields.Tabs.SelectDefaultTab(False)
                Else
                    IsContentShowing = IsFilterButtonClicked

                End If

                SetContentPanelVisibility(IsContentShowing)

                Select Case Fields.Tabs.SelectedTab
                    Case "Grid"
                        ' Only the Grid tab has a loader here, so any other selected tab name
                        ' loads nothing.
                        If IsContentShowing Then _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                End Select

                '  Manage Filter scrollbars
                ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.FILTER_PANEL).ResetScrollbars()

                ' Set up initial control focus.
                SelectInitialControl()

                ' refresh menu counts if necessary
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

                ' collapse/expand filter panel.
                If IsContentShowing AndAlso WFSV.IsAutoCollapseFilterPanel Then
                    ' The filter panel collapses only when content is showing and auto-collapse is
                    ' on; otherwise it is expanded.
                    App.MainForm.CollapseFilterPanel(IsContentShowing)
                Else
                    App.MainForm.ExpandFilterPanel(IsContentShowing)
                End If

            Catch ex As Structures.ScreenDataException
                SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(19, , ex)
            Finally
                ' Drawing resumes even after an error, so the tabs are not left frozen.
                Fields.Tabs.ResumeDrawing()
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub

#End Region

#Region " Get Screen View "

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function

#End Region

#Region " KeyDown "

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

#End Region

#Region " Select Next Control "

        Public Overrides Sub SelectNext()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectNext()
            End If
        End Sub

#End Region

#Region " Select Previous Control "

        Public Overrides Sub SelectPrevious()
            If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
                Fields.Tabs.SelectPrevious()
            End If
        End Sub

#End Region

#Region " Select Initial Control "

        Public Overrides Sub SelectInitialControl()

            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                ' When no InitialControl is set, focus falls to the first filter control.
                SelectFirstFilter()
            End If

        End Sub

#End Region

#Region " Select Next Control "

        Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)

            ' Moves focus among tab-stop controls of the content panel, nested ones included,
            ' wrapping from the last control back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub

#End Region

#Region " Select First Filter "

        Friend Sub SelectFirstFilter()
            ' Starts from the collapse button inside the expanded filter panel, so the next
            ' tab-stop control there gets focus, wrapping if needed.
            CType(ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL), Control).SelectNextControl(Fields.FilterPanelCollapseButton, True, True, True, True)
        End Sub

#End Region

#Region " Set Content Panel Visibility "

        Friend Sub SetContentPanelVisibility(ByVal isVisible As Boolean)

            With Fields
                Dim panel = App.MainForm.ScreenDock.GetLayoutPanel(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
                ' If the content panel is not docked, the method returns and leaves the collapse
                ' button unchanged.
                If panel Is Nothing Then Return

                panel.Visible = isVisible

                ' The collapse button is enabled only while content is visible, so the filter
                ' panel cannot be collapsed while the content is hidden.
                If isVisible Then
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
                Else
                    .FilterPanelCollapseButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
                End If

            End With

        End Sub

#End Region

    End Class
End Namespace
