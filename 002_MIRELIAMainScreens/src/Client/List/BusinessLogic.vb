' Drives a client list screen: it opens the client details screen to add or edit a client, exports
' the filtered list as a PDF or Excel report, handles keyboard shortcuts and the filter panel
' buttons, and refreshes the grid. Every handler works through the Configuration given to the
' constructor; its Fields hold the filter controls and grid, and its DataBinder reloads data.
' Changing any filter clears Grid_DATA.CacheItem, hides the content panel once the screen is
' initialised, and calls RefreshState. RefreshState builds a State from the cached grid data and
' reapplies permissions to the grid tab and the Excel export button. Most handlers send failures
' to SetAbortAndClose and then to ScreenCriticalError.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports CloudStreet.Reporting
Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.Reporting.Interfaces
Imports CloudStreet.UXModel.Structures
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Structures
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Reports.Client.Custom
Imports MIRELIA.Common.Reports.ClientList
Imports MIRELIA.Common.Services
Imports MIRELIA.Common.Structures
Imports MIRELIA.Main.Screens.Client.Details

Namespace Client.List
    ''' <summary>
    ''' Holds no data of its own apart from the last computed State; everything else is read from
    ''' and written to the shared Configuration.
    ''' </summary>
    Public Class BusinessLogic

#Region " Memeber Variables "
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Set only by RefreshState, so it is Nothing until RefreshState has run at least once.
        ''' </summary>
        Private _currentState As State
#End Region

#Region " Constructors "
        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub
#End Region

#Region " Properties "
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property
#End Region

#Region " Screen Events -All screen events are funneled from ScreenWindow for centralized SecuriteModel checking "
        Public Sub ADDCLIENTBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' Opens the details screen with an empty SpawnParameters; unlike the edit path in
                ' Grid_ButtonClick, no ClientID is set.
                App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.Client.Details.Configuration), New MIRELIA.Main.Screens.Client.Details.SpawnParameters(), False)
            End With
        End Sub

        Public Sub ExportClientReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Try
                    ' The report takes the values currently in the filter controls rather than the
                    ' last applied filter, so it follows whatever the user has typed even if
                    ' Filter was not clicked.
                    Dim reportHelper As New ReportHelper(New MIRELIA.Common.Reports.Client.Custom.Report(.RelationshipContactUIDFilterComboBox.SelectedValue, .MainRegionIDFilterComboBox.SelectedValue, CType(.DBSearchTextFilterTextBox.Value, String)))
                    ' A False result means the report could not be opened, and the helper's
                    ' ErrorMessage is shown. A CacheItemException also shows its user message,
                    ' while any other exception is only logged and gives the user no feedback.
                    If Not reportHelper.OpenAsPDF(Nothing, Nothing) Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                End Try
            End With
        End Sub
        Public Sub ExportClientListReportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Try
                    ' Same flow as the PDF export, but builds the client list Excel report from
                    ' the same three filter values and opens it with OpenAsExcel.
                    Dim reportHelper As New ReportHelper(New MIRELIA.Common.Reports.ClientList.Excel.Report(.RelationshipContactUIDFilterComboBox.SelectedValue, .MainRegionIDFilterComboBox.SelectedValue, CType(.DBSearchTextFilterTextBox.Value, String)))
                    If Not reportHelper.OpenAsExcel(Nothing, Nothing) Then
                        MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
                    End If
                Catch ex As CacheItemException
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(ex.UserErrorMessage, False)
                Catch ex As Exception
                    MainForm.LogCustomMethodException(ex)
                End Try
            End With
        End Sub

        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
                With _cfg
                    ' F11 and Alt+C end the handler without doing anything here, so they never
                    ' reach the later branches.
                    If e.KeyCode = Keys.F11 Then
                        Exit Sub
                    ElseIf e.Alt = True And e.KeyCode = Keys.C Then
                        Exit Sub
                    ElseIf e.KeyCode = Keys.F4 Then
                        ' A zero width on the expanded filter panel column means the panel is
                        ' collapsed, so F4 highlights the Expand button; otherwise it highlights
                        ' Collapse.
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
                            ' Calls the handler through the configuration's BusinessLogic with
                            ' Nothing arguments; FilterButton_Click uses neither argument.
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
                ' Screen data errors pass on their own error type and messages, while any other
                ' exception goes with a fixed error type and the exception itself. In both cases
                ' the Finally block shows the critical error once the abort flag is set.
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
        Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
            'Initialise on 1st load
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
            ' Reloads when the screen is not yet initialised, when the grid is dirty, or when
            ' Grid_DATA is not valid. For example, an initialised screen with a clean grid and
            ' valid data skips the reload, and the grid keeps its rows.
            If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid Then
                _cfg.DataBinder.Refresh_Grid()
                ' Marks the grid's dependency permission Enabled only after a reload, so a skipped
                ' refresh leaves that permission unchanged.
                _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            End If
        End Sub

        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As GridRow)
            With _cfg.Fields
                Select Case buttonName
                    Case "GRID_EDITCLIENTBUTTON"
                        ' Rows without a ClientID are ignored, so no details screen opens for
                        ' them.
                        If row.Value(Fields.Grid_Columns.ClientID) Is Nothing Then Exit Sub
                        ' DirectCast needs the cell to hold a boxed Integer; the Nothing case was
                        ' already handled on the line above.
                        App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.Client.Details.Configuration), New MIRELIA.Main.Screens.Client.Details.SpawnParameters With {.ClientID = DirectCast(row.Value(Fields.Grid_Columns.ClientID), Integer?)}, False)
                    ' Any other button name does nothing.
                    Case Else
                End Select
            End With
        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As GridRow)
            With _cfg.Fields
                ' AndAlso binds tighter than OrElse, so an Enabled button always opens the row,
                ' while ReadOnly opens it only when the button is neither a data action
                ' nor modal.
                If Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse Fields.Grid_Columns.EditClientButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditClientButton.IsDataAction AndAlso _
                        Not Fields.Grid_Columns.EditClientButton.ControlPermissions.IsModal Then Grid_ButtonClick(sender, "GRID_EDITCLIENTBUTTON", row)
            End With
        End Sub

        ''' <summary>
        ''' Drops the cached grid data and records that the filter was applied before calling
        ''' Refresh.
        ''' </summary>
        Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                _cfg.IsFilterButtonClicked = True
                _cfg.Refresh()
            End With
        End Sub

        Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' Replaces the spawn parameters so that values the screen was opened with no
                ' longer act as filters.
                _cfg.SpawnParameters = New SpawnParameters
                'Reset all filters 
                .RelationshipContactUIDFilterComboBox.SelectedValue = New Integer?
                .MainRegionIDFilterComboBox.SelectedValue = New Integer?
                .DBSearchTextFilterTextBox.Value = Nothing
                ' Unlike Filter, Clear leaves the flag False before calling Refresh.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
            ' Moves focus forward from the first child of the content panel. The cast assumes that
            ' panel is a TableLayoutPanel and fails if it is not.
            _cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
        End Sub

        Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' After expanding, focus goes to the first filter so the user can type at once.
            _cfg.SelectFirstFilter()
        End Sub

        Public Sub RelationshipContactUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try
                With _cfg.Fields
                    ' The Filter button's modal permission follows Filters_IsValid, so Filter, and
                    ' Alt+F with it, is enabled only while the filter values are valid.
                    If _cfg.DataBinder.Filters_IsValid Then
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
                    Else
                        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                    End If

                    ' Clears the cached results, which were loaded for the old filter values.
                    Grid_DATA.CacheItem = Nothing
                    ' Before initialisation this step is skipped, so loading initial filter values
                    ' neither resets the flag nor hides content.
                    If _cfg.IsInitialised Then
                        _cfg.IsFilterButtonClicked = False
                        _cfg.SetContentPanelVisibility(False)
                    End If
                    ' With the cache now Nothing, GetState reports no grid data, and RefreshState
                    ' disables the Excel list export until data is loaded again.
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
        ''' Same steps as the relationship contact handler, triggered by the region filter.
        ''' </summary>
        Public Sub MainRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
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

        ''' <summary>
        ''' Same steps again, run on each text change in the search box.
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
        ''' Gets the current state of the screen, and by inference all Grids, Buttons and Menu Items.
        ''' </summary>
        ''' <remarks>Can be called before the DataBinder has been invoked.</remarks>
        Protected Function GetState() As State
            With _cfg.Fields
                ' OrElse short-circuits, so Data is never read when CacheItem is Nothing. For
                ' example, a Nothing cache or one with empty Data gives True, and any rows give
                ' False.
                Dim state As New State(Grid_DATA.CacheItem Is Nothing OrElse GeneralHelpers.IsEmpty(Grid_DATA.CacheItem.Data))
                Return state
            End With
        End Function

        ''' <summary>
        ''' Locates and refreshes the BusinessLogic State then refreshes the control Permissions.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields
                    ' Takes a fresh State each time instead of reusing the previous one, because
                    ' the filter handlers clear the cache just before calling this.
                    _currentState = GetState()

                    'Reset state of all controls and menu items
                    .GridTab.ControlPermissions.ResetState()
                    ' Reset first so a Disabled state from an earlier call is cleared; otherwise
                    ' the button would stay disabled after data arrives. Only the Excel list
                    ' button depends on the state, and the PDF button is not touched here.
                    .ExportClientListReportButton.ControlPermissions.ResetState()
                    If _currentState.HasNoGridData Then .ExportClientListReportButton.ControlPermissions.StatePermissionType = PermissionType.Disabled

                    'Posssibly an external screen has locked the screen? - Call ApplyPermissionType to ensure that contraints are bubbled to all buttons etc
                    .ExportClientListReportButton.ControlPermissions.ApplyPermissionType()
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
