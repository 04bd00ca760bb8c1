Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Base
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.Structures
Imports CloudStreet.WinForms.Classes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.Buttons

' ReSharper disable once CheckNamespace
Namespace Title.List
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Each shortcut exits after handling, so one key press runs at most one action. Any exception
    ''' aborts and closes the screen; a ScreenDataException passes on its own error details, while
    ''' any other exception is reported as error type 19.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            With _cfg
                ' F12 and F11 only move focus to the button. Alt+S and Alt+C also run the action,
                ' and only when that button is Enabled and the Grid tab is showing.
                If e.KeyCode = Keys.F12 Then '  Select the correct element if F12 is pressed.
                    'select correct GRID
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridSaveButton.Select()
                    End If
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.S Then '  Select the correct element if Alt+S is pressed.
                    If .Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridSaveButton.Select()
                        .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If

                If e.KeyCode = Keys.F11 Then '  Select the correct element if F11 is pressed.
                    'select correct GRID
                    If .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridCancelButton.Select()
                    End If
                    Exit Sub
                End If

                If e.Alt And e.KeyCode = Keys.C Then '  Select the correct element if Alt+C is pressed.
                    If .Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso
                       .Fields.Tabs.SelectedTab = "Grid" Then
                        _cfg.Fields.GridCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Exit Sub
                End If
            End With
        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            _cfg.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The grid is initialised on first use. Its rows are reloaded only on the first load, when it
    ''' holds unsaved edits, or when the cached data is no longer valid.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
        If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

        If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid() Then
            '  Code for GRID population or refresh.
            _cfg.DataBinder.Refresh_Grid()
            _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
        End If
    End Sub

    Public Sub Grid_GridChanged(sender As Object, row As GridRow)
        If Not row Is Nothing Then
            ' Storing each row's result in the ISVALID column lets Grid_IsValid check the whole
            ' grid without re-running the rules on every row.
            row.Value(Fields.Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
        End If

        Grid_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.Grid.Name)
    End Sub

    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, ByVal row As GridRow)
        With _cfg.Fields
            Select Case buttonName
                Case "GRID_DELETEBUTTON"
                    ' A row with no ID that was not added in this session cannot be deleted.
                    If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Fields.Grid_Columns.TitleID) Is Nothing Then
                        MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
                        Exit Sub
                    End If
                    ' Unsaved rows are removed outright. Saved rows only have their deleted flag
                    ' toggled, so a second click restores them until the next save.
                    If .Grid.CurrentRow(False).Value(Fields.Grid_Columns.TitleID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Fields.Grid_Columns.TitleID) Is DBNull.Value Then
                        .Grid.DeleteCurrentRow()
                    Else
                        .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Fields.Grid_Columns.COLUMN_ISDELETED)
                    End If
                    .Grid.RepaintCurrentRow()
                    .Grid.IsDirty = True
                    Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
            End Select
        End With
    End Sub

    Friend Sub Grid_RowClick(sender As Object, column As GridColumn, row As GridRow)
        With _cfg.Fields
            ' Only a click on the error button of a row flagged with an error shows a message. A
            ' row with no error text gets a generic message instead.
            If column.Equals(Fields.Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Fields.Grid_Columns.COLUMN_ERRORFLAG)) Then
                If row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
                    MessageBoxHelper.ShowOK(CStr(row.Value(Fields.Grid_Columns.COLUMN_ERRORTEXT)), False)
                Else
                    MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
                End If
            End If
        End With
    End Sub

#Region "Grid Permissions"

    ''' <summary>
    ''' This holds the last modal state that was applied, so the main form is only locked or
    ''' unlocked when the dirty state changes.
    ''' </summary>
    Private isModal As Boolean

    Public Sub Grid_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        With _cfg.Fields

            '  Just a note here. In the following code we are setting the modal nature of the edit\delete buttons on the GRID depending
            '  on whether we are dealing with a one to many or a many to one (each row standing as a distinct parent) relationship.
            '  In cases of many to one the permissions of the edit\delete GRID controls are set independently to their parents by adding 
            '  modal permission checks against the criteria field (generally the key field) in the GRID, or at a higher level in the table
            '  mapped onto the screen.

            Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
            ' Unsaved edits in either the data binder or the grid count as dirty.
            If _cfg.Fields.Grid.IsDirty Then isDirty = True

            Dim canSave As Boolean = True
            If Not Grid_IsValid() Then canSave = False

            ' No change in dirty state means the main-form locks stay as they are.
            If isDirty = isModal Then
            ElseIf isDirty = True Then
                'we just became dirty
                isModal = True
                App.MainForm.IsModal = True
                Dim permissionType As PermissionType = PermissionType.ReadOnly
                Dim gridPermissionType As PermissionType = PermissionType.Disabled
                ' While edits are pending, other windows and both menus become read-only so the
                ' user cannot leave the screen mid-edit.
                App.MainForm.SetNonActiveWindows(PermissionType.ReadOnly)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType
            Else
                'we just became clean
                isModal = False
                App.MainForm.IsModal = False
                Dim permissionType As PermissionType = PermissionType.Enabled
                Dim gridPermissionType As PermissionType = PermissionType.Enabled
                App.MainForm.SetNonActiveWindows(PermissionType.Enabled)
                App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = permissionType
                App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = permissionType

            End If

            'screen level
            'save
            If isDirty AndAlso canSave Then
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If

            'cancel
            If isDirty Then
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
            Else
                .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
            End If
            ' Update grid formatting - mindful of modal permissions
            .Grid.ApplyPermissionType()
        End With
    End Sub

    Public Function Grid_IsValid() As Boolean
        With _cfg.Fields
            ' An inactive grid or one with no data never blocks saving.
            If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse
               .Grid.Data Is Nothing Then
                Return True
            End If

            ' Only rows explicitly flagged False count as invalid; rows whose flag is unset do
            ' not.
            Dim valid = Not (From row In .Grid.Data
                                Where row.Field(Of Boolean?)(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName) = False).Any()

            If valid AndAlso .Grid.IsDirty AndAlso .Grid.CurrentRow(False) IsNot Nothing Then
                ' While the grid is dirty and no row is flagged invalid, the result comes from
                ' re-checking the current row (not the empty new-row line).
                Return Grid_RowIsValid(.Grid.CurrentRow(False))
            End If
            Return valid
        End With
    End Function

    '****************************************************************************************************************************************
    '*             RowIsValid contains the per row validation rules. RowIsValid is called whenever a cell value changes in a grid.          *
    '****************************************************************************************************************************************
    Public Function Grid_RowIsValid(row As GridRow) As Boolean
        With _cfg.Fields
            If row Is Nothing Then Return False

            ' A row marked for deletion passes whatever its other values are, so it cannot block
            ' the save that removes it.
            If row.ValidationValue(Fields.Grid_Columns.COLUMN_ISDELETED) Then Return True

            ' A name is required on every row that is kept.
            If row.ValidationValue(Fields.Grid_Columns.TitleName) Is Nothing Then Return False

            Return True
        End With
    End Function

#End Region

    Public Sub GridSaveButton_Click(sender As Object, e As EventArgs)
        Dim gridIsValid As Boolean = True
        Dim gridSaved As Boolean = True
        Dim isPartialSuccess As Boolean = False
        With _cfg.Fields
            ' This repeats the permission check so that a direct call cannot save while the button
            ' is inactive.
            If .GridSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

            If gridIsValid Then
                If gridSaved Then gridSaved = _cfg.DataBinder.Grid_Save()
                If .Grid.IsPartialSuccess Then isPartialSuccess = True

                If .Grid.HasError Then
                    ' For example, 3 failed rows give "3 record(s) could not be saved...". The
                    ' message is set before the grid reloads.
                    .Grid.SaveErrorMessage = (String.Format(
                        "{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.",
                        .Grid.ErrorCount))
                Else
                    .Grid.SaveErrorMessage = Nothing
                End If
            End If

            ' After a full save the whole screen refreshes. After a failure only the grid reloads,
            ' and then the error count is shown.
            If gridIsValid And gridSaved Then
                _cfg.Refresh()
            Else
                If gridIsValid Then
                    _cfg.DataBinder.Refresh_Grid()

                    If .Grid.HasError Then
                        MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
                    End If
                End If
            End If
        End With
    End Sub

    Public Sub CancelButton_Click(sender As Object, e As EventArgs)

        With _cfg.Fields
            _cfg.Refresh()
        End With
    End Sub

    Friend Sub Grid_Leave(sender As Object, e As EventArgs)
        With _cfg.Fields

            ' Leaving the grid discards a new row while the grid is invalid, so a half-entered row
            ' does not keep the save button disabled.
            If Not Grid_IsValid() AndAlso Not .Grid.CurrentRow(False) Is Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
                .Grid.DeleteCurrentRow()
            End If

        End With
    End Sub
End Class
End Namespace
