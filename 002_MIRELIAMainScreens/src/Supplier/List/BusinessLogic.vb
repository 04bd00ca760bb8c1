' Routes the supplier list screen's events to actions on the shared Configuration passed in at
' construction. Filter edits enable or disable the Filter button and hide stale results. Filter
' and Clear drop the grid cache and call Configuration.Refresh. Grid clicks open the Details
' screen for the row's supplier. Keyboard shortcuts reuse the button handlers, but only while the
' matching button's permission is Enabled. Guarded handlers record failures with SetAbortAndClose
' and raise ScreenCriticalError in Finally when an abort is pending.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Structures
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Supplier.List
    ''' <summary>
    ''' Handles the events of the supplier list screen: filtering, opening Details, keyboard
    ''' shortcuts and permissions.
    ''' </summary>
    Public Class BusinessLogic

#Region " Memeber Variables "
        ''' <summary>
        ''' This is the screen's shared configuration. Handlers read Fields, DataBinder and the
        ''' screen flags through it, so any flag set here is what Configuration.Refresh sees next.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructors "
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region " Screen Events -All screen events are funneled from ScreenWindow for centralized SecuriteModel checking "
        Public Sub ADDSUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Empty spawn parameters open the Details screen for a new supplier.
                App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.Supplier.Details.Configuration), New MIRELIA.Main.Screens.Supplier.Details.SpawnParameters(), False)
            End With
        End Sub

        ''' <summary>
        ''' F11 and Alt+C return without any action in this handler. Each matched key exits at once,
        ''' so only one branch runs per key press.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A zero-width expanded filter column means the panel is collapsed, so F4
                        ' highlights the Expand button; otherwise it highlights Collapse. F4 does
                        ' not toggle the panel itself.
                        If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
                            _cfg.Fields.FilterPanelExpandButton.Highlight()
                        Else
                            _cfg.Fields.FilterPanelCollapseButton.Highlight()
                        End If
                        Exit Sub
                    ElseIf e.Alt = True And e.KeyCode = Keys.F Then
                        ' The shortcut runs the same handler as the button, and only while the
                        ' button's permission is Enabled.
                        If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelFilterButton.Select()
                            .BusinessLogic.FilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    ElseIf e.Alt = True And e.KeyCode = Keys.L Then
                        ' As with Alt+F, the shortcut is ignored unless the Clear button is
                        ' Enabled.
                        If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                            .Fields.FilterPanelClearButton.Select()
                            .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If
                End With
            Catch ex As ScreenDataException
                ' Screen data failures pass their own error type, parameter text and user message.
                ' Any other exception is passed as the exception object with code 19.
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'Handle any abort errors
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region

#Region " Screen Logic "
        ''' <summary>
        ''' The grid reloads when the screen is not yet initialised, when the grid is dirty, or when
        ''' the grid cache check fails. For example, during the first Refresh from ShowScreen,
        ''' IsInitialised is still False, so the grid always loads. On a later refresh with a clean
        ''' grid and a live cache, nothing is fetched.
        ''' </summary>
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            'Initialise on 1st load
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                ' The dependency permission is set only on the reload path, after Refresh_Grid has
                ' bound the data.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        ''' <summary>
        ''' Dispatches grid button clicks by button name; any name other than
        ''' GRID_EDITSUPPLIERBUTTON is ignored.
        ''' </summary>
        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITSUPPLIERBUTTON"
                        ' A row without a SupplierID cannot be opened, so the click does nothing.
                        If row.Value(Fields.Grid_Columns.SupplierID) Is Nothing Then Exit Sub
                        ' A non-Nothing SupplierID sets HasSpawnCallValue to True, unlike the
                        ' empty parameters used by the Add button. The cell value is cast to
                        ' Integer? before it is assigned.
                        App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.Supplier.Details.Configuration), New MIRELIA.Main.Screens.Supplier.Details.SpawnParameters With {.SupplierID = DirectCast(row.Value(Fields.Grid_Columns.SupplierID), Integer?)}, False)
                    Case Else
                End Select
            End With
        End Sub

        ''' <summary>
        ''' A double-click goes through Grid_ButtonClick, so the same missing-SupplierID check
        ''' applies.
        ''' </summary>
        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            With _cfg.Fields
                ' AndAlso binds tighter than OrElse, so an Enabled button always opens the row,
                ' while ReadOnly opens it only when the button is neither a data action
                ' nor modal.
                If Fields.Grid_Columns.EditSupplierButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse Fields.Grid_Columns.EditSupplierButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditSupplierButton.IsDataAction AndAlso _
                        Not Fields.Grid_Columns.EditSupplierButton.ControlPermissions.IsModal Then Grid_ButtonClick(sender, "GRID_EDITSUPPLIERBUTTON", row)
            End With
        End Sub

        ''' <summary>
        ''' Applying the filters drops the grid cache and sets IsFilterButtonClicked. Refresh copies
        ''' that flag into IsContentShowing when the filters are valid, so the Grid tab reloads and
        ''' is shown.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' Clearing replaces the spawn parameters with an empty set and resets both filters before
        ''' Refresh runs. Because IsFilterButtonClicked is False, Refresh keeps the content panel
        ''' hidden until Filter is pressed again.
        ''' </summary>
        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.SpawnParameters = New SpawnParameters
                'Reset all filters 
                .MainRegionIDFilterComboBox.SelectedValue = New Integer?
                .DBSearchTextFilterTextBox.Value = Nothing
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        ''' <summary>
        ''' After collapsing, focus moves to the next tab-stop control after the content panel's
        ''' first child, wrapping if none follows.
        ''' </summary>
        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        ''' <summary>
        ''' After expanding, focus moves to the first tab-stop control after the collapse button.
        ''' </summary>
        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' The Filter button's modal permission follows DataBinder.Filters_IsValid after each
        ''' change, so invalid filters cannot be applied from the button or Alt+F.
        ''' </summary>
        Public Sub MainRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Dropping the cache makes the grid reload once the filter is applied again.
                    Grid_DATA.CacheItem = Nothing
                    ' Once the screen is initialised, any edit makes the shown results stale. The
                    ' content panel is hidden and the flag cleared until Filter is pressed again.
                    ' Before initialisation, visibility is left to Refresh.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    ' Reapplies permissions so the Filter button's new modal state takes effect at
                    ' once.
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'Handle any abort errors
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

        ''' <summary>
        ''' Follows the same flow as the region combo box handler and runs on each text change in
        ''' the search box.
        ''' </summary>
        Public Sub DBSearchTextFilterTextBox_TextChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    Grid_DATA.CacheItem = Nothing
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    RefreshState()
                End With
            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'Handle any abort errors
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub

#End Region

#Region " UI State Methods - For UI development only "

        ''' <summary>
        ''' Refreshes the control Permissions; the screen has no state that changes them.
        ''' </summary>
        Public Sub RefreshState()
            ' Resetting before applying means the grid tab's permission type is reapplied from a
            ' cleared state on every call.
            Try
                With _cfg.Fields
                    'Reset state of all controls and menu items
                    .GridTab.ControlPermissions.ResetState()

                    'Posssibly an external screen has locked the screen? - Call ApplyPermissionType to ensure that contraints are bubbled to all buttons etc
                    .GridTab.ControlPermissions.ApplyPermissionType()
                End With

            Catch ex As ScreenDataException
                _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
            Catch ex As Exception
                _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
            Finally
                'Handle any abort errors
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
            End Try
        End Sub
#End Region

    End Class
End Namespace
