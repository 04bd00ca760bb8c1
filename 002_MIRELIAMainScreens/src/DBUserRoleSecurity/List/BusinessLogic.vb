Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace DBUserRoleSecurity.List

    ''' <summary>
    ''' Screen logic for the role permissions list: edit a permission (DBUserRoleSecurity/Editor)
    ''' and the filter panel.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Each handler that needs new data clears Grid_DATA.CacheItem and then calls _cfg.Refresh,
        ''' which reloads the grid through RefreshGrids_GridTab when the Grid tab is selected and
        ''' content is showing. The Filter button sets IsFilterButtonClicked, and Clear and filter
        ''' changes clear it; the flag decides whether Refresh shows results. Editing opens the
        ''' editor as a dialog with the row's ID and reloads the grid afterwards unless the dialog
        ''' was cancelled.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            ' F5 drops the cache so the refresh below fetches the grid again instead of reusing
            ' it.
            If e.KeyCode = Keys.F5 Then
                Grid_DATA.CacheItem = Nothing
                _cfg.Refresh()
            End If
        End Sub

        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' The reload is skipped only when the screen is initialised, the grid is not dirty and
            ' Grid_DATA reports valid.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub

            _cfg.DataBinder.Refresh_Grid()

            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End Sub

        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            Dim userRoleSecurityID As Integer? = row.Value(Fields.Grid_Columns.UserRoleSecurityID)
            ' A row with no ID, or any button other than edit, does nothing.
            If userRoleSecurityID Is Nothing OrElse buttonName <> GRID_EDITDBUSERROLESECURITYBUTTON Then Exit Sub

            Dim result = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.DBUserRoleSecurity.Editor.Configuration), New MIRELIA.Main.Screens.DBUserRoleSecurity.Editor.SpawnParameters() With {.UserRoleSecurityID = userRoleSecurityID})
            ' A Cancel result still reloads when the dialog reports HasRowVersionValidation.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                Grid_DATA.CacheItem = Nothing
                _cfg.Refresh()
            End If
        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            ' Double-click goes through the same edit path, but only while the edit button's
            ' current permission is Enabled.
            If Fields.Grid_Columns.EditDBUserRoleSecurityButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                Grid_ButtonClick(sender, GRID_EDITDBUSERROLESECURITYBUTTON, row)
            End If
        End Sub

        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            Grid_DATA.CacheItem = Nothing
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End Sub

        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' A new SpawnParameters instance replaces the one the screen was opened with.
                _cfg.SpawnParameters = New SpawnParameters()
                .UserRoleIDFilterComboBox.SelectedValue = Nothing
                ' With the flag False, Refresh keeps the content hidden even when the filters are
                ' valid, until Filter is clicked.
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        End Sub

        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' A changed filter hides the results until Filter is pressed.
        ''' </summary>
        Public Sub Filter_Changed(sender As Object, e As EventArgs)
            Grid_DATA.CacheItem = Nothing
            ' Before initialisation only the cache is cleared, so changes raised before the screen
            ' is initialised do not hide the content.
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
        End Sub

    End Class
End Namespace
