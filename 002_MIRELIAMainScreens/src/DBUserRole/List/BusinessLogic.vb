Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace DBUserRole.List

    ''' <summary>
    ''' Screen logic for the user roles list: view a role's users (DBUser/List), delete a role (the
    ''' database refuses while users hold it) and the filter panel.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' Shared screen configuration, used for Fields, DataBinder, Refresh and the filter state.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub KeyDown(e As KeyEventArgs)
            If e.KeyCode = Keys.F5 Then
                ' F5 drops the cached grid data before Refresh, so the grid reloads instead of
                ' reusing the cache.
                Grid_DATA.CacheItem = Nothing
                _cfg.Refresh()
            End If
        End Sub

        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            ' The grid is initialised once, on first use.
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' The reload is skipped only when the screen is initialised, the grid is not dirty and
            ' the cached data is valid. The first load, before IsInitialised is set, therefore
            ' always fetches.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub

            _cfg.DataBinder.Refresh_Grid()

            ' The grid is enabled only after its data has been bound.
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End Sub

        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            Dim userRoleID As Integer? = row.Value(Fields.Grid_Columns.UserRoleID)
            ' A row without a UserRoleID ignores both buttons.
            If userRoleID Is Nothing Then Exit Sub

            Select Case buttonName
                Case GRID_VIEWDBUSERBUTTON
                    ' Opens the user list screen, passing this role's ID in its spawn parameters
                    ' with HasSpawnCallValue set.
                    App.MainForm.OpenScreen(GetType(MIRELIA.Main.Screens.DBUser.List.Configuration), New MIRELIA.Main.Screens.DBUser.List.SpawnParameters() With {.UserRoleID = userRoleID, .HasSpawnCallValue = True})

                Case GRID_DELETEBUTTON
                    ' Any answer other than Yes cancels the delete.
                    If MessageBoxHelper.ShowYesNo($"Are you sure you want to delete the role {row.Value(Fields.Grid_Columns.UserRoleName)}?") <> DialogResult.Yes Then Exit Sub
                    Dim procResult As ProcResult = APSV.DataLayer.DBUserRole.Delete(userRoleID)
                    If procResult.Success Then
                        ' On success the cache is cleared, so the following Refresh refetches and
                        ' the deleted role drops out.
                        Grid_DATA.CacheItem = Nothing
                        _cfg.Refresh()
                    Else
                        ' Only non-validation failures are logged; every failure shows the user
                        ' message.
                        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                        MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                    End If
            End Select
        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            ' A double-click does the same as the view-users button.
            Grid_ButtonClick(sender, GRID_VIEWDBUSERBUTTON, row)
        End Sub

        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            Grid_DATA.CacheItem = Nothing
            ' Setting the flag makes Refresh show the content, provided the filters are valid.
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End Sub

        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' Clearing replaces the spawn parameters with new ones, so values passed by the
                ' opener are dropped. The checkbox goes back to checked, and the content stays
                ' hidden after Refresh until Filter is pressed.
                _cfg.SpawnParameters = New SpawnParameters()
                .IsNotSystemFilterCheckBox.IsChecked = True
                _cfg.IsFilterButtonClicked = False
                _cfg.Refresh()
            End With
        End Sub

        Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
        End Sub

        Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
            App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
            ' After expanding, focus moves to the first filter control.
            _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' A changed filter hides the results until Filter is pressed.
        ''' </summary>
        Public Sub Filter_Changed(sender As Object, e As EventArgs)
            ' The cache is always dropped. The content is hidden only after initialisation, so
            ' setting filters during the first load does not hide it.
            Grid_DATA.CacheItem = Nothing
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
        End Sub

    End Class
End Namespace
