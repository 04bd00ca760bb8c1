' Handles the user actions on a grid screen that lists machine models, with a filter panel beside
' it: shortcut keys, filter changes, grid edits, merge and delete buttons, save and cancel. Every
' handler works through the shared Configuration held in _cfg, which provides the fields, the
' DataBinder, Refresh and the abort-and-close error path. Editing the grid marks rows valid or
' invalid and then calls Grid_RefreshControlPermissions. That call puts the whole application into
' a modal state and enables Save and Cancel. Save, cancel and filter actions end in _cfg.Refresh,
' and clearing Grid_DATA.CacheItem first makes the next load fetch data again instead of reusing
' the cache.
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.Interfaces
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Structures
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Screens
Imports MIRELIA.Main.Screens.MachineModel.List.Fields

Namespace MachineModel.List

  Public Class BusinessLogic

    ''' <summary>
    ''' Shared screen state passed in by the constructor; every method reads fields, the binder and
    ''' flags through it, so it must be set before any handler runs.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    ''' <summary>
    ''' Maps keyboard shortcuts to screen actions. Each recognised key returns straight after its
    ''' branch, and any other key falls through with no effect.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

      Try

        With _cfg

          ' F12 and F11 only move focus to Save or Cancel. Alt+S and Alt+C run the action, but
          ' only on the Grid tab and only when the button is Enabled.
          If (e.KeyCode = Keys.F12) Then
            If (.Fields.Tabs.SelectedTab = "Grid") Then
              _cfg.Fields.GridSaveButton.Select()
            End If
            Return
          ElseIf (e.Alt And e.KeyCode = Keys.S) Then
            If (.Fields.GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid") Then
              .Fields.GridSaveButton.Select()
              .BusinessLogic.GridSaveButton_Click(Nothing, Nothing)
            End If
            Return
          ElseIf (e.KeyCode = Keys.F11) Then
            If (.Fields.Tabs.SelectedTab = "Grid") Then
              _cfg.Fields.GridCancelButton.Select()
            End If
            Return
          ElseIf (e.Alt And e.KeyCode = Keys.C) Then
            If (.Fields.GridCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled AndAlso .Fields.Tabs.SelectedTab = "Grid") Then
              .Fields.GridCancelButton.Select()
              .BusinessLogic.CancelButton_Click(Nothing, Nothing)
            End If
            Return
          ElseIf (e.KeyCode = Keys.F4) Then
            If (CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0) Then
              _cfg.Fields.FilterPanelExpandButton.Highlight()
            Else
              _cfg.Fields.FilterPanelCollapseButton.Highlight()
            End If
            Return
          ElseIf (e.Alt And e.KeyCode = Keys.F) Then
            If (.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
              .Fields.FilterPanelFilterButton.Select()
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Return
          ElseIf (e.Alt And e.KeyCode = Keys.L) Then
            If (.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Return
          End If
        End With

      Catch ex As MIRELIA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

      Finally
        ' The critical-error report runs only once a catch above has set the abort flag, and it
        ' names this method as the source.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\MachineModel\MachineModel.List\BusinessLogic.vb", "KeyDown")
      End Try

    End Sub

#Region "GRID"

    ''' <summary>
    ''' Initialises the grid on first use, then reloads it from the binder only when the screen is
    ''' not yet initialised, the grid holds unsaved edits, or the cached grid data is no longer
    ''' valid. A reload also sets the grid's dependency permission to Enabled.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)

      If Not _cfg.Fields.Grid.IsInitialised Then
        _cfg.Fields.Grid.Initialise()
      End If
      If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
        _cfg.DataBinder.Refresh_Grid()
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If

    End Sub

    ''' <summary>
    ''' Runs after each grid edit. It stores the row's validity in the hidden ISVALID column, which
    ''' Grid_IsValid later scans, and then recomputes the modal state and the Save and Cancel
    ''' permissions.
    ''' </summary>
    Public Sub Grid_GridChanged(ByVal sender As System.Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

      If (row IsNot Nothing) Then
        row.Value(Grid_Columns.COLUMN_ISVALID) = Grid_RowIsValid(row)
      End If
      Grid_RefreshControlPermissions(UserInteractionType.Grid, _cfg.Fields.Grid.Name)

    End Sub

    Public Sub Grid_CellEditorInitialised(ByVal sender As System.Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

      With _cfg.Fields
        Select Case column.ColumnName
          ' The machine range list is reloaded only for rows with no MachineModelID, which are
          ' rows not yet saved; existing rows keep the combo's current binding. A failed
          ' data-layer call raises a ScreenDataException to the caller.
          Case Grid_Columns.MachineRangeID.ColumnName
            If row.Value(Grid_Columns.MachineModelID) Is Nothing Then
              Dim dalResult = APSV.DataLayer.MachineRange.Get(True, Nothing)
              If Not dalResult.Success Then Throw New ScreenDataException(dalResult, False, False)
              .Grid.RebindCombo(dalResult.Data)
            End If
        End Select
      End With

    End Sub

    Public Sub Grid_ButtonClick(ByVal sender As System.Object, ByVal buttonName As System.String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

      With _cfg.Fields
        Select Case buttonName
          ' Rows without a MachineModelID cannot be merged, so the dialog opens only for saved
          ' rows. The screen refreshes when the dialog ends other than by Cancel, or when it
          ' reports a row-version validation, so that concurrent changes are reloaded.
          Case "GRID_EDITMACHINEMODEL_MERGEBUTTON"

            If (row.Value(Grid_Columns.MachineModelID) Is Nothing) Then Exit Sub
            Dim result = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(MachineModel_Merge.Editor.Configuration), New MachineModel_Merge.Editor.SpawnParameters With {.MachineModelID = row.Value(Grid_Columns.MachineModelID)})
            If result.Result <> Windows.Forms.DialogResult.Cancel OrElse result.HasRowVersionValidation Then
              _cfg.Refresh()
            End If
          Case "GRID_DELETEBUTTON"

            ' A row that is neither newly added nor carrying an ID has no database record to
            ' delete, so the user is told and nothing changes.
            If Not .Grid.CurrentRow(False).IsAdded AndAlso .Grid.CurrentRow(False).Value(Grid_Columns.MachineModelID) Is Nothing Then
              CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK("This row cannot be deleted as it does not exist in the database", False)
              Exit Sub
            End If

            ' Unsaved rows (ID Nothing or DBNull) are removed at once. Saved rows only flip their
            ' ISDELETED flag, so a second click restores the row and the delete is applied on
            ' save.
            If .Grid.CurrentRow(False).Value(Grid_Columns.MachineModelID) Is Nothing OrElse .Grid.CurrentRow(False).Value(Grid_Columns.MachineModelID) Is DBNull.Value Then
              .Grid.DeleteCurrentRow()
            Else
              .Grid.CurrentRow(False).Value(Grid_Columns.COLUMN_ISDELETED) = Not .Grid.CurrentRow(False).Value(Grid_Columns.COLUMN_ISDELETED)
            End If
            ' Any delete counts as an edit: marking the grid dirty and then re-running
            ' Grid_GridChanged turns on the modal state and enables Save and Cancel.
            .Grid.RepaintCurrentRow()
            .Grid.IsDirty = True
            Grid_GridChanged(.Grid, .Grid.CurrentRow(False))
        End Select
      End With

    End Sub

    Friend Sub Grid_RowClick(ByVal sender As Object, ByVal column As CloudStreet.WinForms.Controls.Grids.GridColumn, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)

      With _cfg.Fields

        ' Only a click on the error-button column of a row flagged with an error shows a message;
        ' an empty error text gets a fallback message.
        If column.Equals(Grid_Columns.COLUMN_ERRORBUTTON) AndAlso CBool(row.Value(Grid_Columns.COLUMN_ERRORFLAG)) = True Then
          If row.Value(Grid_Columns.COLUMN_ERRORTEXT) <> "" Then
            MessageBoxHelper.ShowOK(row.Value(Grid_Columns.COLUMN_ERRORTEXT), False)
          Else
            MessageBoxHelper.ShowOK("The error message could not be retrieved", False)
          End If
        End If

      End With

    End Sub

    Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        ' Double-click opens the merge dialog when the merge button is Enabled. It also opens it
        ' when the button is ReadOnly, not a data action and not modal.
        If Grid_Columns.EditMachineModel_MergeButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
        (Grid_Columns.EditMachineModel_MergeButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
         Not Grid_Columns.EditMachineModel_MergeButton.IsDataAction AndAlso
         Not Grid_Columns.EditMachineModel_MergeButton.ControlPermissions.IsModal) Then
          ' The row goes through Grid_ButtonClick, so a double-click on an unsaved row does
          ' nothing there.
          Grid_ButtonClick(sender, "GRID_EDITMACHINEMODEL_MERGEBUTTON", row)
        End If

      End With
    End Sub

#End Region

    ''' <summary>
    ''' Clearing the cache forces Refresh to query again with the current filter values, and the
    ''' flag records that the results come from an explicit Filter press.
    ''' </summary>
    Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With

    End Sub

    ''' <summary>
    ''' Resets to the default filter: fresh spawn parameters, no machine range, empty search text
    ''' and Active checked. The cache is cleared and the clicked flag is reset before the refresh.
    ''' </summary>
    Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.SpawnParameters = New SpawnParameters
        .MachineRangeIDFilterComboBox.SelectedValue = Nothing
        .DBSearchTextFilterTextBox.Value = Nothing
        .IsActiveFilterCheckBox.IsChecked = True
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With

    End Sub

    Public Sub CollapseFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      CloudStreet.WinForms.Base.App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)

      ' After collapsing, focus moves to the first control of the content panel so it does not
      ' stay on the hidden filter controls.
      _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)

    End Sub

    Public Sub ExpandFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      CloudStreet.WinForms.Base.App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()

    End Sub

#Region "FILTER FIELDS"

    ''' <summary>
    ''' Runs on every change of the machine range filter. It enables or disables Filter according to
    ''' the binder's filter validation and drops the cached data.
    ''' </summary>
    Public Sub MachineRangeIDFilterComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          ' Once the screen is initialised, a filter change hides the results and resets the
          ' clicked flag, so rows that no longer match the filter are not shown until Filter is
          ' pressed again. The guard stops the initial binding from hiding the content panel.
          If (_cfg.IsInitialised) Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With

      Catch ex As MIRELIA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\MachineModel\MachineModel.List\BusinessLogic.vb", "MachineRangeIDFilterComboBox_SelectedValueChanged")
      End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as the machine range handler, but for the search text.
    ''' </summary>
    Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          If (_cfg.IsInitialised) Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With

      Catch ex As MIRELIA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\MachineModel\MachineModel.List\BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
      End Try

    End Sub

    ''' <summary>
    ''' Follows the same steps as the other filter handlers, but for the Active checkbox.
    ''' </summary>
    Public Sub IsActiveFilterCheckBox_ToggleStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Try

        With _cfg.Fields

          If _cfg.DataBinder.Filters_IsValid Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          If (_cfg.IsInitialised) Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If

        End With

      Catch ex As MIRELIA.Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
      Catch ex As Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\MachineModel\MachineModel.List\BusinessLogic.vb", "IsActiveFilterCheckBox_ToggleStateChanged")
      End Try

    End Sub

#End Region

#Region "CRITERIA CHANGED"

    ''' <summary>
    ''' Remembers the modal state last applied, so the screen-wide permission changes below run only
    ''' when the state flips, not on every edit.
    ''' </summary>
    Private _isModal As Boolean
    ''' <summary>
    ''' The screen is modal while either the binder or the grid is dirty. Entering that state locks
    ''' the rest of the application and this screen's filters; leaving it restores them. Save and
    ''' Cancel are then recalculated on every call: Save needs modal and valid, Cancel needs only
    ''' modal.
    ''' </summary>
    Public Sub Grid_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType,
                                              Optional ByVal gridName As String = Nothing)

      With _cfg.Fields
        Dim isModal As Boolean = _cfg.DataBinder.IsDirty
        If _cfg.Fields.Grid.IsDirty Then isModal = True
        Dim isValid As Boolean = True

        '========================================
        '1: Grid data
        '========================================
        If Not Grid_IsValid() Then isValid = False

        '========================================
        '2: Set remaining permissions for screen
        '========================================
        If isModal <> _isModal Then

          _isModal = isModal

          Dim gridPermission As PermissionType
          Dim refineForm As PermissionType

          ' The main form's modal flag and non-active windows are switched here, so anything that
          ' makes the grid dirty without calling this method leaves the rest of the application
          ' unlocked.
          CloudStreet.WinForms.Base.App.MainForm.IsModal = isModal
          If isModal Then
            'PUT NON MODAL FORMS IN READ ONLY AND PREVENT THE MODAL FORM BEIN CLOSED
            gridPermission = PermissionType.ReadOnly
            refineForm = PermissionType.Disabled
          Else
            'RETURN FORMS TO ORIGINAL STATE
            gridPermission = PermissionType.Enabled
            refineForm = PermissionType.Enabled
          End If
          ' While modal, other windows, both menus, the filter inputs and the merge button drop to
          ' ReadOnly. This keeps the user on this screen until they save or cancel.
          CloudStreet.WinForms.Base.App.MainForm.SetNonActiveWindows(gridPermission)

          CloudStreet.WinForms.Base.App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = gridPermission
          CloudStreet.WinForms.Base.App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = gridPermission

          .MachineRangeIDFilterComboBox.ControlPermissions.ModalPermissionType = gridPermission
          .DBSearchTextFilterTextBox.ControlPermissions.ModalPermissionType = gridPermission
          .IsActiveFilterCheckBox.ControlPermissions.ModalPermissionType = gridPermission

          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = refineForm
          .FilterPanelClearButton.ControlPermissions.ModalPermissionType = refineForm

          Grid_Columns.EditMachineModel_MergeButton.ControlPermissions.ModalPermissionType = gridPermission

        End If

        '===========================================================================================
        '5. Enable any specific actions e.g. commit, when specific conditions are met
        '===========================================================================================
        If isModal AndAlso isValid Then
          .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .GridSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        If isModal Then
          .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
        Else
          .GridCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
        End If

        ' The grid reapplies the permission changes only after all the permission types have been
        ' set.
        .Grid.ApplyPermissionType()

      End With

    End Sub

#End Region

#Region "VALIDATION FUNCTIONS"


    ''' <summary>
    ''' A disabled grid or one with no data counts as valid. Otherwise a single row whose ISVALID is
    ''' False makes the grid invalid, while Nothing counts as valid: for rows True, Nothing and
    ''' False, only the third gives Not False = True, so Any is True and the result is False.
    ''' </summary>
    Public Function Grid_IsValid() As Boolean

      Dim result As Boolean = True

      With _cfg.Fields

        If .Grid.ControlPermissions.CurrentPermissionType = PermissionType.Disabled OrElse .Grid.Data Is Nothing Then Return True

        result = Not CBool(.Grid.Data.AsEnumerable().Any(Function(row) (Not row.Field(Of Boolean?)(Grid_Columns.COLUMN_ISVALID.ColumnName)).GetValueOrDefault()))
        ' When the row scan passes and there are edits, the current row is checked as well, so its
        ' latest value decides the result.
        If result AndAlso .Grid.IsDirty Then Return Grid_RowIsValid(.Grid.CurrentRow(True))

        Return result

      End With

    End Function

    Public Function Grid_RowIsValid(ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow) As Boolean
      With _cfg.Fields
        ' A missing row is invalid. Through Grid_IsValid, that makes a dirty grid with no current
        ' row invalid.
        If row Is Nothing Then Return False
        If CBool(row.ValidationValue(Grid_Columns.COLUMN_ISDELETED)) Then Return True
        Return True
      End With
    End Function

#End Region

#Region "SAVE"

    Public Sub GridSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      Dim isOK As Boolean = True
      Dim result As Boolean = True
      Dim isPartialSuccess As Boolean = False

      With _cfg.Fields

        ' Exits at once unless Save is Enabled, which also covers the Alt+S shortcut, since that
        ' path calls this method with no sender.
        If Not .GridSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then Exit Sub

        '1) GRID
        If isOK Then
          ' The binder's save result decides between a full refresh and a grid-only reload.
          ' Partial success and the error count come from the grid after the save.
          If result Then result = _cfg.DataBinder.Grid_Save()
          If .Grid.IsPartialSuccess Then isPartialSuccess = True
          If .Grid.HasError Then
            ' The message uses the grid's error count, e.g. 2 failed rows give "2 record(s) could
            ' not be saved...".
            .Grid.SaveErrorMessage = String.Format("{0} record(s) could not be saved. Please click the red error icon(s) to view details then amend and save, or cancel your changes.", .Grid.ErrorCount)
          Else
            .Grid.SaveErrorMessage = Nothing
          End If
        End If

        'RESULT
        If isOK And result Then
          ' A full save refreshes the whole screen. Otherwise only the grid is reloaded and the
          ' error message is shown, so the user can open each row's error icon.
          _cfg.Refresh()
        Else
          If isOK Then
            _cfg.DataBinder.Refresh_Grid()
            If .Grid.HasError Then MessageBoxHelper.ShowOK(.Grid.SaveErrorMessage, False)
          End If
        End If

      End With

    End Sub

    ''' <summary>
    ''' Cancelling goes only through Refresh; no edits are reverted here directly.
    ''' </summary>
    Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

      With _cfg.Fields
        _cfg.Refresh()
      End With

    End Sub

#End Region

#Region "Grid_Leave"

    Friend Sub Grid_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
      'Tabbing through the grid can add a new row instead of adding a row and pressing save.
      'When the grid is left and that new row is invalid, the row is deleted.
      With _cfg.Fields
        ' Validity is checked first. The null check on the current row comes before IsNewRow, so
        ' leaving an empty grid does not fail. Only a new row is removed; invalid rows that
        ' already exist stay in the grid.
        If Not Grid_IsValid() AndAlso .Grid.CurrentRow(False) IsNot Nothing AndAlso .Grid.CurrentRow(False).IsNewRow Then
          .Grid.DeleteCurrentRow()
        End If
      End With
    End Sub

#End Region

  End Class

End Namespace
