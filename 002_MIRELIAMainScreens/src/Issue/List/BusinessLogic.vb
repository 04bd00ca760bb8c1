' Event handlers for an issue list screen: a filter panel, a results grid with per-row buttons,
' and keyboard shortcuts, all working through the shared Configuration held in _cfg. Each
' filter-change handler re-checks the filters through DataBinder.Filters_IsValid, enables or
' disables the Filter button, drops the cached grid data and, once the screen is initialised,
' hides the content panel. Results are shown again only after FilterButton_Click sets
' IsFilterButtonClicked and calls Refresh. Handlers that can fail record the error with
' SetAbortAndClose, and their Finally block raises ScreenCriticalError whenever IsAbortAndClose is
' set.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Main.Screens.Issue
Imports MIRELIA.Main.Screens.Job
Imports MIRELIA.Main.Screens.Client
Imports MIRELIA.Main.Screens.Issue.List
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers

Namespace Issue.List

  ''' <summary>
  ''' Holds no state of its own beyond the Configuration; every handler reads and writes screen
  ''' state through _cfg, its Fields, its DataBinder and the module-level Grid_DATA and
  ''' FILTER_PANEL_DATA caches.
  ''' </summary>
  Public Class BusinessLogic

    ''' <summary>
    ''' Set once by the constructor and shared by every handler.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config
    End Sub

#Region " Screen Layout Business Logic "

    ''' <summary>
    ''' Opens the issue editor as a dialog and, if an issue was saved, opens its details screen.
    ''' </summary>
    Public Sub ADDISSUEBUTTON_Click(sender As Object, e As System.EventArgs)
      With _cfg.Fields
        ' Pre-fills the new issue with the client in the filter fields and the machine currently
        ' picked in the machine filter, which may be Nothing.
        Dim addIssueResult = App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters With {
                                                       .ClientID = _cfg.Fields.ClientID,
                                                       .MachineID = _cfg.Fields.MachineIDFilterComboBox.SelectedValue})
        Dim addIssueFields = CType(addIssueResult.Fields, Editor.Fields)
        ' A cancelled dialog, or one that closes without assigning an IssueID, leaves the list as
        ' it is.
        If addIssueResult.Result <> DialogResult.Cancel AndAlso addIssueFields.IssueID.HasValue Then
          MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {.IssueID = addIssueFields.IssueID}, False)
        End If
      End With
    End Sub

    ''' <summary>
    ''' Screen-level shortcuts; each recognised key returns at once, so later branches never run for
    ''' the same keystroke.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
      Try
        With _cfg
          ' F11 and Alt+C are consumed here without any action in this handler.
          If e.KeyCode = Keys.F11 Then
            Return
          ElseIf e.Alt And e.KeyCode = Keys.C Then
            Return
          ElseIf e.KeyCode = Keys.F4 Then
            ' A zero-width expanded filter column means the panel is collapsed, so F4 highlights
            ' the expand button; any other width highlights the collapse button.
            If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
              .Fields.FilterPanelExpandButton.Highlight()
            Else
              .Fields.FilterPanelCollapseButton.Highlight()
            End If
            Return
          ElseIf e.Alt And e.KeyCode = Keys.F Then
            ' Alt+F runs the filter only while the Filter button is Enabled, matching what a mouse
            ' click allows; the handler is called directly with Nothing arguments because it uses
            ' neither.
            If .Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.FilterPanelFilterButton.Select()
              .BusinessLogic.FilterButton_Click(Nothing, Nothing)
            End If
            Return
          ElseIf e.Alt And e.KeyCode = Keys.L Then
            ' Alt+L clears filters under the same permission rule as Alt+F.
            If .Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
              .Fields.FilterPanelClearButton.Select()
              .BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
            End If
            Return
          End If
        End With
      Catch uEx As Common.Structures.ScreenDataException
        ' ScreenDataException carries its own error type, parameter text and user-facing message,
        ' which are passed through unchanged.
        _cfg.SetAbortAndClose(CType(uEx.ErrorType, Int32), uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
      Catch ex As System.Exception
        ' Any other exception is recorded as ScreenUnhandledException with the exception itself
        ' attached.
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
      Finally
        ' Runs on success and failure alike, so the critical-error path fires whenever the abort
        ' flag is set when the handler ends.
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

#End Region

#Region " Grid Business Logic "

    ''' <summary>
    ''' Initialises the grid on first use, then reloads it only when needed.
    ''' </summary>
    Public Sub RefreshGrids_GridTab(sender As Object, e As System.EventArgs)
      If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
      ' Reloads when the screen is not initialised, the grid is dirty, or the cached grid data is
      ' invalid. Example: initialised, clean and valid gives Not(True) OrElse Not True, which is
      ' False, so no reload.
      If Not (_cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty) OrElse Not Grid_DATA.IsValid() Then
        _cfg.DataBinder.Refresh_Grid()
        ' The grid is enabled only after a reload has bound data to it.
        _cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
      End If
    End Sub

    ''' <summary>
    ''' Dispatches by the button name string, so each Case must match the name the grid reports for
    ''' that button.
    ''' </summary>
    Public Sub Grid_ButtonClick(sender As Object, buttonName As String, row As CloudStreet.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        Select Case buttonName
          Case "GRID_EDITISSUEBUTTON"
            ' Rows with no IssueID are ignored.
            If IsNothing(row.Value(Fields.Grid_Columns.IssueID)) Then Return
            App.MainForm.OpenScreen(GetType(Details.Configuration), New Details.SpawnParameters With {.IssueID = row.Value(Fields.Grid_Columns.IssueID)})
          Case "GRID_ADDSERVICEBUTTON"
            If IsNothing(row.Value(Fields.Grid_Columns.IssueID)) Then Return
            ' The job editor is pre-filled with the row's client and machine.
            Dim editJobResult = App.MainForm.OpenDialog(GetType(Job.Editor.Configuration), New Job.Editor.SpawnParameters With {
                                                          .ClientID = row.Value(Fields.Grid_Columns.ClientID),
                                                          .MachineID = row.Value(Fields.Grid_Columns.MachineID)})
            Dim resultEditJob As Boolean = editJobResult.Result <> DialogResult.Cancel
            Dim jobFields As Job.Editor.Fields = editJobResult.Fields
            ' And does not short-circuit; if jobFields is Nothing the ?. gives a Nothing Boolean,
            ' which If treats as False, so no screen opens.
            If resultEditJob And jobFields?.JobID.HasValue Then _
              App.MainForm.OpenScreen(GetType(Job.Details.Configuration), New Job.Details.SpawnParameters With {
                .JobID = CType(editJobResult.Fields, Job.Editor.Fields).JobID})
          Case "GRID_EDITJOBBUTTON"
            ' Both an IssueID and a JobID are required before the job screen opens.
            If IsNothing(row.Value(Fields.Grid_Columns.IssueID)) OrElse IsNothing(row.Value(Fields.Grid_Columns.JobID)) Then Return
            App.MainForm.OpenScreen(GetType(Job.Details.Configuration), New Job.Details.SpawnParameters With {.JobID = row.Value(Fields.Grid_Columns.JobID)})
        End Select
      End With
    End Sub

    ''' <summary>
    ''' Double-clicking a row acts like the row's edit-issue button.
    ''' </summary>
    Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
      With _cfg.Fields
        ' AndAlso binds tighter than OrElse, so this is Enabled OrElse (ReadOnly AndAlso not a
        ' data action AndAlso not modal); an Enabled button opens the issue whatever its other
        ' flags.
        If Fields.Grid_Columns.EditIssueButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled _
           OrElse Fields.Grid_Columns.EditIssueButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly _
           AndAlso Not Fields.Grid_Columns.EditIssueButton.IsDataAction _
           AndAlso Not Fields.Grid_Columns.EditIssueButton.ControlPermissions.IsModal Then
          Grid_ButtonClick(sender, "GRID_EDITISSUEBUTTON", row)
        End If
      End With
    End Sub

#End Region

#Region " Filter Business Logic "

    ''' <summary>
    ''' Clearing the cache before Refresh makes the grid load fresh data for the current filters.
    ''' </summary>
    Public Sub FilterButton_Click(sender As Object, e As System.EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        _cfg.IsFilterButtonClicked = True
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Resets every filter to its empty state and refreshes without the filter applied.
    ''' </summary>
    Public Sub ClearFilterButton_Click(sender As Object, e As System.EventArgs)
      With _cfg.Fields
        Grid_DATA.CacheItem = Nothing
        ' Replaces the screen's spawn parameters with a fresh default instance.
        _cfg.SpawnParameters = New SpawnParameters
        .ClientID = Nothing
        .ClientIDFilterSelector.Value = Nothing
        .MachineIDFilterComboBox.SelectedValue = Nothing
        .JobIDFilterComboBox.SelectedValue = Nothing
        .IssueNumberFilterTextBox.Value = Nothing
        ' The status filter is reset to -1 rather than Nothing, unlike the other filters.
        .FilterIssueStatusIDFilterComboBox.SelectedValue = -1
        .ActionPriorityIDFilterComboBox.SelectedValue = Nothing
        .RegionIDFilterComboBox.SelectedValue = Nothing
        ' With the flag false, the following Refresh runs as if Filter had not been pressed.
        _cfg.IsFilterButtonClicked = False
        _cfg.Refresh()
      End With
    End Sub

    ''' <summary>
    ''' Collapses the filter panel, then moves focus into the content area.
    ''' </summary>
    Public Sub CollapseFilterButton_Click(sender As Object, e As System.EventArgs)
      App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
      ' Expects the content panel to be a TableLayoutPanel with at least one child control; focus
      ' starts from its first control.
      _cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
    End Sub

    ''' <summary>
    ''' Expands the filter panel and puts focus on the first filter.
    ''' </summary>
    Public Sub ExpandFilterButton_Click(sender As Object, e As System.EventArgs)
      App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
      _cfg.SelectFirstFilter()
    End Sub

    ''' <summary>
    ''' Lets the user pick a client from a selector dialog; a cancelled dialog leaves the current
    ''' client unchanged.
    ''' </summary>
    Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
      With _cfg.Fields
        Dim clientResult = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {
                                                                                                   .ClientID = Nothing})
        If clientResult.Result <> DialogResult.Cancel Then
          ' ClientID is set before the displayed name; ClientIDFilterSelector_TextChanged reads
          ' .ClientID, so it sees the new ID if it runs on this Value change.
          .ClientID = CType(clientResult.Fields, Client.Selector.Fields).ClientID
          .ClientIDFilterSelector.Value = CType(clientResult.Fields, Client.Selector.Fields).ClientName
        End If
      End With
    End Sub

    ''' <summary>
    ''' Handles a change of client: the machine filter depends on the client, so its list is rebuilt
    ''' or cleared.
    ''' </summary>
    Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          ' Filter validity is re-checked on every change, and the Filter button's modal
          ' permission follows the result.
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          ' The old machine selection belonged to the previous client, so it is cleared before the
          ' list is rebuilt.
          .MachineIDFilterComboBox.SelectedValue = Nothing
          If .ClientID.HasValue Then
            ' Loads the chosen client's machines; a failed load throws, and the Catch below turns
            ' it into an abort.
            FILTER_PANEL_DATA.MachineID_CACHEITEM = APSV.DataLayer.Machine_SimpleList.Get(.ClientID, False, Nothing, Nothing)
            If Not FILTER_PANEL_DATA.MachineID_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(FILTER_PANEL_DATA.MachineID_CACHEITEM, False, False)
            ' Events are suppressed while the combo is filled, so loading items does not run
            ' MachineIDFilterComboBox_SelectedValueChanged.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            .MachineIDFilterComboBox.Initialize(FILTER_PANEL_DATA.MachineID_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' The machine filter is usable only when a client is chosen; otherwise it is emptied
            ' and made read-only.
            .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
          Else
            .MachineIDFilterComboBox.Clear()
            .MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
          End If

          ' Any cached results no longer match the filters.
          Grid_DATA.CacheItem = Nothing
          ' Before initialisation the screen is still setting its filters; afterwards a change
          ' hides the results until Filter is pressed again.
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch uEx As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(uEx.ErrorType, Int32), uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Same sequence as the client handler minus the machine reload: re-check validity, drop cached
    ''' results, and once initialised reset the flag and hide the content panel.
    ''' </summary>
    Public Sub MachineIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch uEx As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(uEx.ErrorType, Int32), uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Job filter change; follows the shared filter-change sequence.
    ''' </summary>
    Public Sub JobIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch uEx As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(uEx.ErrorType, Int32), uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Fires on each text change, so results are hidden while the issue number is still being
    ''' typed.
    ''' </summary>
    Public Sub IssueNumberFilterTextBox_TextChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch uEx As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(uEx.ErrorType, Int32), uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Status filter change; also fires when ClearFilterButton_Click sets the value to -1.
    ''' </summary>
    Public Sub FilterIssueStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch uEx As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(uEx.ErrorType, Int32), uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Priority filter change; follows the shared filter-change sequence.
    ''' </summary>
    Public Sub ActionPriorityIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch uEx As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(uEx.ErrorType, Int32), uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub

    ''' <summary>
    ''' Region filter change; follows the shared filter-change sequence.
    ''' </summary>
    Public Sub RegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
      Try
        With _cfg.Fields
          If _cfg.DataBinder.Filters_IsValid() Then
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
          Else
            .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
          End If

          Grid_DATA.CacheItem = Nothing
          If _cfg.IsInitialised Then
            _cfg.IsFilterButtonClicked = False
            _cfg.SetContentPanelVisibility(False)
          End If
        End With
      Catch uEx As Common.Structures.ScreenDataException
        _cfg.SetAbortAndClose(CType(uEx.ErrorType, Int32), uEx.Message, Nothing, uEx.ParameterText, uEx.UserErrorMessage)
      Catch ex As System.Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
      Finally
        If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
      End Try
    End Sub
#End Region

#Region " Field Level Validation "

    ''' <summary>
    ''' Checks the typed issue number against the text box's own MinValue and MaxValue when focus
    ''' leaves it.
    ''' </summary>
    Public Sub IssueNumberFilterTextBox_Leave(sender As Object, e As EventArgs)

      Dim tbIssueNumber = _cfg.Fields.IssueNumberFilterTextBox

      ' Example: with MinValue 1 and a typed 0, the message reads "cannot be less than 1" and the
      ' value is cleared; the # pattern prints only the integer part.
      If Not IsNothing(tbIssueNumber.Value) AndAlso tbIssueNumber.Value < tbIssueNumber.MinValue Then
        MessageBoxHelper.ShowOK($"'Issue No.' cannot be less than {tbIssueNumber.MinValue:#################}", False)
        tbIssueNumber.Value = Nothing
      End If

      ' Runs after the minimum check; a value cleared there is Nothing, so at most one message is
      ' shown.
      If Not IsNothing(tbIssueNumber.Value) AndAlso tbIssueNumber.Value > tbIssueNumber.MaxValue Then
        MessageBoxHelper.ShowOK($"'Issue No.' cannot be greater than {tbIssueNumber.MaxValue:#################}", False)
        tbIssueNumber.Value = Nothing
      End If

    End Sub

#End Region

  End Class

End Namespace
