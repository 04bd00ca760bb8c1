Imports CloudStreet.Reporting.Helpers
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace DBUser.List

    ''' <summary>
    ''' Screen logic for the users list: add and edit users (DBUser/Editor), ask for a password
    ''' reset, export the users report, and the filter panel.
    ''' </summary>
    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

        Public Sub ADDDBUSERBUTTON_Click(sender As Object, e As EventArgs)
            ' Opens the editor dialog with empty spawn parameters, so DBUserID stays Nothing and
            ' HasSpawnCallValue stays False.
            Dim result As ScreenResult = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.DBUser.Editor.Configuration), New MIRELIA.Main.Screens.DBUser.Editor.SpawnParameters())

            ' Reloads when the dialog ended other than by Cancel, or when it was cancelled but
            ' reports a row-version validation.
            If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                ' The grid's cache item is cleared before Refresh, which calls
                ' RefreshGrids_GridTab only when content is showing and the Grid tab is selected.
                Grid_DATA.CacheItem = Nothing
                _cfg.Refresh()
            End If
            ' A cancel with row-version validation runs both the reload above and this refocus on
            ' the first filter.
            If result.Result = DialogResult.Cancel Then _cfg.SelectFirstFilter()
        End Sub

        ''' <summary>
        ''' The users report (Excel) for the current filters.
        ''' </summary>
        Public Sub EXPORTREPORTBUTTON_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Try
                    ' The report takes the same three filter values as the grid query: role,
                    ' active state and search text.
                    Dim reportHelper As New ReportHelper(New MIRELIA.Common.Reports.DBUser.Excel.Report(.UserRoleIDFilterComboBox.SelectedValue, .IsCompositeActiveFilterCheckBox.IsChecked.Value, .DBSearchTextFilterTextBox.Value, False))
                    ' OpenAsExcel reports failure through its return value, and the helper's
                    ' ErrorMessage is then shown.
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

        Public Sub KeyDown(e As KeyEventArgs)
            If e.KeyCode = Keys.F5 Then
                Grid_DATA.CacheItem = Nothing
                _cfg.Refresh()
            End If
        End Sub

        Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
            If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

            ' The fetch is skipped only when the screen is initialised, the grid is not dirty and
            ' Grid_DATA is valid. On the first Refresh from ShowScreen, IsInitialised is still
            ' False, so the rows are always fetched then.
            If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid Then Exit Sub

            ' Refresh_Grid throws ScreenDataException when the query fails; when called from
            ' Configuration.Refresh, that aborts the screen.
            _cfg.DataBinder.Refresh_Grid()

            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        End Sub

        Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            ' Rows without a user ID are ignored for every button.
            Dim dbUserID As Integer? = row.Value(Fields.Grid_Columns.DBUserID)
            If dbUserID Is Nothing Then Exit Sub

            Select Case buttonName
                Case GRID_EDITDBUSERBUTTON
                    ' Same reload rule as adding a user, without the refocus on cancel.
                    Dim result = App.MainForm.OpenDialog(GetType(MIRELIA.Main.Screens.DBUser.Editor.Configuration), New MIRELIA.Main.Screens.DBUser.Editor.SpawnParameters() With {.DBUserID = dbUserID})
                    If result.Result <> DialogResult.Cancel OrElse result.HasRowVersionValidation Then
                        Grid_DATA.CacheItem = Nothing
                        _cfg.Refresh()
                    End If

                Case GRID_RESETPASSWORDBUTTON
                    ' The security refresh sets the new temporary password on the account and
                    ' e-mails it.
                    If MessageBoxHelper.ShowYesNo($"Reset the password of {row.Value(Fields.Grid_Columns.DisplayName)}?") <> DialogResult.Yes Then Exit Sub
                    Dim procResult As ProcResult = APSV.DataLayer.DBUser_PasswordResetRequest.Execute(dbUserID)
                    If procResult.Success Then
                        Grid_DATA.CacheItem = Nothing
                        _cfg.Refresh()
                    Else
                        ' Validation failures are shown but not logged; other failures are logged
                        ' and then shown.
                        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
                        MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
                    End If
            End Select
        End Sub

        Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
            ' Double-click acts as the edit button only while that grid column is enabled, so the
            ' same permission governs both paths.
            If Fields.Grid_Columns.EditDBUserButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
                Grid_ButtonClick(sender, GRID_EDITDBUSERBUTTON, row)
            End If
        End Sub

        Public Sub FilterButton_Click(sender As Object, e As EventArgs)
            Grid_DATA.CacheItem = Nothing
            ' Set before Refresh so that, with the filters valid, Refresh shows the content.
            _cfg.IsFilterButtonClicked = True
            _cfg.Refresh()
        End Sub

        Public Sub ClearFilterButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                Grid_DATA.CacheItem = Nothing
                ' Fresh spawn parameters drop any values the screen was opened with.
                _cfg.SpawnParameters = New SpawnParameters()
                .UserRoleIDFilterComboBox.SelectedValue = Nothing
                .DBSearchTextFilterTextBox.Value = Nothing
                ' On a first load, Active is checked only when no spawn value was passed; Clear
                ' always checks it.
                .IsCompositeActiveFilterCheckBox.IsChecked = True
                ' With this False, Refresh hides the content: the cleared filters are applied, but
                ' the grid stays hidden until Filter is pressed.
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
            ' Before initialisation only the cache item is cleared, leaving visibility to Refresh.
            If _cfg.IsInitialised Then
                _cfg.IsFilterButtonClicked = False
                _cfg.SetContentPanelVisibility(False)
            End If
        End Sub

    End Class
End Namespace
