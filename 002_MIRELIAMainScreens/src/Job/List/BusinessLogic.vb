' Handles the events of a job list screen: filter changes, the filter and clear buttons, grid row
' actions, keyboard shortcuts, and opening the job editor, details and client selector screens.
' Every handler works through the Configuration given to the constructor, which supplies the
' controls, the data binder and the screen flags. When a filter changes, the filter button's
' permission is recalculated, Grid_DATA.CacheItem is cleared, IsFilterButtonClicked is reset and
' the content panel is hidden. Pressing Filter validates the dates, sets the flag and calls
' Refresh, and RefreshGrids_GridTab reloads the grid when it is next shown. Handlers wrapped in
' Try route failures through SetAbortAndClose and then ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common

Namespace Job.List
''' <summary>
''' Holds no state of its own beyond the configuration, so every handler reads and writes screen
''' state through _cfg.
''' </summary>
Public Class BusinessLogic

#Region "Declarations"

	''' <summary>
	''' Assigned once in the constructor and never replaced; each handler depends on it for Fields,
	''' DataBinder and the IsInitialised, IsFilterButtonClicked and IsAbortAndClose flags.
	''' </summary>
	Private ReadOnly _cfg As Configuration

#End Region 'Declarations

#Region "Constructors"

	Public Sub New(ByVal config As Configuration)
		_cfg = config
	End Sub

#End Region 'Constructors

#Region "Screen-Specific Methods"

	''' <summary>
	''' Seeds the editor dialog with the current ClientID and the job type and machine chosen in the
	''' filters, so a new job starts from what the list is filtered on. Details open only when the
	''' dialog was not cancelled and the editor produced a JobID; the list grid is not refreshed
	''' here.
	''' </summary>
	Public Sub ADDJOBBUTTON_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			Dim screenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Job.Editor.Configuration),
				New Job.Editor.SpawnParameters With {
					.ClientID = _cfg.Fields.ClientID,
					.JobTypeID = _cfg.Fields.JobTypeIDFilterComboBox.SelectedValue,
					.MachineID = _cfg.Fields.MachineIDFilterComboBox.SelectedValue
				}
			)
			' The cast runs before the result check, so it runs whether or not the dialog was
			' cancelled.
			Dim f As Job.Editor.Fields = DirectCast(screenResult.Fields, Job.Editor.Fields)

			If screenResult.Result <> Windows.Forms.DialogResult.Cancel Then
				If f.JobID IsNot Nothing Then
					MainForm.OpenScreen(GetType(Job.Details.Configuration), New Job.Details.SpawnParameters() With {.JobID = f.JobID})
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Only a few keys are acted on: F11 and Alt+C return at once, F4 picks the expand or collapse
	''' button, and Alt+F and Alt+L run the filter or clear action. Any other key falls through with
	''' nothing done.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)
		Try
			With _cfg
				'Special Keys
				If e.KeyCode = Keys.F11 Then Exit Sub  'Handled by the module
				If e.Alt = True AndAlso e.KeyCode = Keys.C Then Exit Sub  'Handled by the module (&Criteria)

				If e.KeyCode = Keys.F4 Then
					' A width of 0 for the expanded filter column means the panel is collapsed, so
					' F4 targets the expand button; any other width targets the collapse button.
					If App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0F Then
						_cfg.Fields.FilterPanelExpandButton.Highlight()
					Else
						_cfg.Fields.FilterPanelCollapseButton.Highlight()
					End If
					Exit Sub
				End If

				If e.Alt =True AndAlso e.KeyCode = Keys.F Then
					' The shortcut does nothing unless the button's current permission is Enabled,
					' which keeps the key from bypassing a disabled or read-only button.
					If _cfg.Fields.FilterPanelFilterButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
						_cfg.Fields.FilterPanelFilterButton.Select
						' The call goes through _cfg.BusinessLogic, meaning the instance the
						' configuration holds, and passes Nothing for sender and args, which
						' FilterButton_Click never reads.
						_cfg.BusinessLogic.FilterButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If

				If e.Alt = True AndAlso e.KeyCode = Keys.L Then
					If _cfg.Fields.FilterPanelClearButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
						_cfg.Fields.FilterPanelClearButton.Select
						' ClearFilterButton_Click also ignores its arguments, so passing Nothing
						' here is enough.
						_cfg.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If

			End With
		Catch ex As Common.Structures.ScreenDataException
			' A ScreenDataException carries its own error type, parameter text and user message,
			' and these are passed on unchanged.
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			' Any other exception is recorded as ScreenUnhandledException, with the exception
			' itself attached.
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
		Finally
			' The flag is checked even when this call threw nothing, so an abort flagged earlier
			' also reaches the critical error path here.
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Initialises the grid on first use, then skips the reload only when all three hold: the
	''' screen is initialised, the grid is not dirty, and the cached grid data is valid. If any of
	''' them fails, Refresh_Grid reloads the grid and it is enabled through its dependency
	''' permission.
	''' </summary>
	Public Sub RefreshGrids_GridTab(ByVal sender As Object, ByVal e As EventArgs)
		'Refresh grids when grid tab is selected/loaded. Check to see if grid data has changed since the new filter parameters were set
		If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()
		If _cfg.IsInitialised AndAlso Not _cfg.Fields.Grid.IsDirty AndAlso Grid_DATA.IsValid() Then Exit Sub
		_cfg.DataBinder.Refresh_Grid()
		_cfg.Fields.Grid.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
	End Sub

	''' <summary>
	''' Dispatches on the clicked button's name, and only the edit-job button is handled; any other
	''' name matches no case and does nothing.
	''' </summary>
	Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			Select Case buttonName
				Case Fields.Grid_Columns.EditJobButton.Name
					' A row whose JobID cell is Nothing is ignored, so no details screen is opened
					' without a key.
					If row.Value(Fields.Grid_Columns.JobID) Is Nothing Then Exit Sub
					MainForm.OpenScreen(GetType(Job.Details.Configuration), New Job.Details.SpawnParameters() With {.JobID = row.Value(Fields.Grid_Columns.JobID)})
			End Select
		End With
	End Sub

	Friend Sub Grid_RowDoubleClick(sender As Object, row As CloudStreet.WinForms.Controls.Grids.GridRow)
		With _cfg.Fields
			' The literal "GRID_EDITJOBBUTTON" must match Fields.Grid_Columns.EditJobButton.Name,
			' or Grid_ButtonClick matches no case and a double-click does nothing. A double-click
			' opens the job only when the edit button itself could be used: it is Enabled, or it
			' is ReadOnly and is neither a data action nor modal.
			If Fields.Grid_Columns.EditJobButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled OrElse (Fields.Grid_Columns.EditJobButton.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditJobButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditJobButton.ControlPermissions.IsModal)  Then Grid_ButtonClick(sender, "GRID_EDITJOBBUTTON", row)
		End With
	End Sub

	''' <summary>
	''' Runs validation before any refresh. For example, with From set to 10/05 and To set to 01/05,
	''' the message is shown, and the cache, the flag and the screen are left as they were. Errors
	''' are gathered in a list and joined with new lines, so further checks can add to the same
	''' message.
	''' </summary>
	Public Sub FilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		With _cfg.Fields
			Dim combinedErrorMessages As New List(Of String)

			If .FromDateFilterDatePicker.Value > .ToDateFilterDatePicker.Value Then combinedErrorMessages.Add("'Service From Date' cannot be after 'Service To Date'")

			'Show errors if any
			If combinedErrorMessages.Count > 0 Then
				MessageBoxHelper.ShowOK(String.Join(vbNewLine, combinedErrorMessages.ToArray), False)
			Else
				'Indicate that Grid data is dirty so it can be refreshed
				Grid_DATA.CacheItem = Nothing

				'Indicate the filter button has been clicked so grids can be refreshed
				_cfg.IsFilterButtonClicked = True

				'Trigger a manual refresh
				_cfg.Refresh()
			End If
		End With
	End Sub

	''' <summary>
	''' Resets everything in the order of cache, spawn parameters, then filter controls, and finally
	''' refreshes with IsFilterButtonClicked set to False. Replacing SpawnParameters with a new
	''' instance discards the values the screen was opened with.
	''' </summary>
	Public Sub ClearFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		With _cfg.Fields
			'Indicate that Grid data is dirty so it can be refreshed
			Grid_DATA.CacheItem = Nothing

			'Clear Spawn Parameters
			_cfg.SpawnParameters = New SpawnParameters

			'Clear filters
			.JobTypeIDFilterComboBox.SelectedValue = Nothing
			' ClientID holds the selected client's key while the selector shows only its name (see
			' ClientIDFilterSelector_Button_Click), so both must be cleared.
			_cfg.Fields.ClientID = Nothing
			.ClientIDFilterSelector.Value = Nothing
			.MachineIDFilterComboBox.SelectedValue = Nothing
			.JobNumberFilterTextBox.Value = Nothing
			' The job status filter is reset to -2 rather than Nothing, unlike every other filter
			' here.
			.JobStatusIDFilterComboBox.SelectedValue = -2
			.MinEngineerUIDFilterComboBox.SelectedValue = Nothing
			.MainRegionIDFilterComboBox.SelectedValue = Nothing
			.FromDateFilterDatePicker.Value = Nothing
			.ToDateFilterDatePicker.Value = Nothing

			'Indicate that the search button has NOT been clicked so grids can be refreshed
			_cfg.IsFilterButtonClicked = False

			'Trigger a manual refresh
			_cfg.Refresh()
		End With
	End Sub

	''' <summary>
	''' Collapses the panel, passing whether content is showing, then moves focus to the first child
	''' of the content panel. This assumes that panel is a TableLayoutPanel with at least one
	''' control.
	''' </summary>
	Public Sub CollapseFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
		_cfg.SelectNextControl(DirectCast(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), Windows.Forms.TableLayoutPanel).Controls(0), True)
	End Sub

	Public Sub ExpandFilterButton_Click(ByVal sender As Object, ByVal e As EventArgs)
		' Mirrors the collapse handler: once the panel is expanded, focus goes to the first filter
		' instead of the content.
		App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
		_cfg.SelectFirstFilter()
	End Sub

	'LOOKUP CONTROLS
	Public Sub ClientIDFilterSelector_Button_Click(sender As Object, e As EventArgs)
		' Opens the client selector with no client preselected. On any result other than Cancel,
		' both the key and the display name are stored. ClientID is assigned before the selector
		' text, so ClientIDFilterSelector_TextChanged, which reads ClientID, sees the new key if
		' the text change raises it.
		With _cfg.Fields
			Dim screenResult = App.MainForm.OpenDialog(GetType(Client.Selector.Configuration), New Client.Selector.SpawnParameters With {.ClientID = Nothing})
			If screenResult.Result <> System.Windows.Forms.DialogResult.Cancel Then
				Dim screenResultFields As Client.Selector.Fields = DirectCast(screenResult.Fields, Client.Selector.Fields)
				.ClientID = screenResultFields.ClientID
				.ClientIDFilterSelector.Value = screenResultFields.ClientName
			End If
		End With
	End Sub

	'FILTER CONTROLS
	Public Sub JobTypeIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		' Follows the pattern every filter-change handler below shares. The filter button's modal
		' permission follows DataBinder.Filters_IsValid, and the grid cache is cleared. Once the
		' screen is initialised, the filter flag is reset and the content panel hidden, so results
		' no longer match the filters until Filter is pressed again. Changes made before
		' initialisation leave the flag and the panel alone.
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
				End If

				'Indicate that Grid data is dirty so it can be refreshed
				Grid_DATA.CacheItem = Nothing

				'Switch off content when filter is changed so grids can be refreshed
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	Public Sub ClientIDFilterSelector_TextChanged(sender As Object, e As EventArgs)
		' Besides the shared filter steps, this rebuilds the dependent machine list for the chosen
		' client. It branches on ClientID rather than on the selector's text.
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
				End If

				'Refresh child combobox
				.MachineIDFilterComboBox.SelectedValue = Nothing
				If .ClientID.HasValue Then
					Dim cacheItem = Helpers.APSV.DataLayer.Machine_SimpleList.Get(.ClientID.Value)
					' A failed lookup becomes a ScreenDataException, which the Catch below turns
					' into an abort of the screen.
					If Not cacheItem.Success Then Throw New Common.Structures.ScreenDataException(cacheItem, False, False)
					' Events are suppressed only around Initialize, so loading the new list does
					' not fire the machine combo's change handler partway through.
					CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
					.MachineIDFilterComboBox.Initialize(cacheItem.Data, DAL.Silos.Machine_SimpleList.Fields.MACHINEID, DAL.Silos.Machine_SimpleList.Fields.MACHINEFULLNAME)
					CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
					.MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				Else
					' With no client, the machine list is emptied and made ReadOnly, so a machine
					' can only be picked after a client.
					.MachineIDFilterComboBox.Clear()
					.MachineIDFilterComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
				End If

				'Indicate that Grid data is dirty so it can be refreshed
				Grid_DATA.CacheItem = Nothing

				'Switch off content when filter is changed so grids can be refreshed
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Applies the same filter-change steps as the job type handler, for the machine filter.
	''' </summary>
	Public Sub MachineIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
				End If

				'Indicate that Grid data is dirty so it can be refreshed
				Grid_DATA.CacheItem = Nothing

				'Switch off content when filter is changed so grids can be refreshed
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Applies the same filter-change steps, and fires as the job number text changes; the range
	''' check happens separately in JobNumberFilterTextBox_Leave.
	''' </summary>
	Public Sub JobNumberFilterTextBox_TextChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
				End If

				'Indicate that Grid data is dirty so it can be refreshed
				Grid_DATA.CacheItem = Nothing

				'Switch off content when filter is changed so grids can be refreshed
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Applies the same filter-change steps, for the job status filter.
	''' </summary>
	Public Sub JobStatusIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
				End If

				'Indicate that Grid data is dirty so it can be refreshed
				Grid_DATA.CacheItem = Nothing

				'Switch off content when filter is changed so grids can be refreshed
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Applies the same filter-change steps, for the engineer filter.
	''' </summary>
	Public Sub MinEngineerUIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
				End If

				'Indicate that Grid data is dirty so it can be refreshed
				Grid_DATA.CacheItem = Nothing

				'Switch off content when filter is changed so grids can be refreshed
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Applies the same filter-change steps, for the region filter.
	''' </summary>
	Public Sub MainRegionIDFilterComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
				End If

				'Indicate that Grid data is dirty so it can be refreshed
				Grid_DATA.CacheItem = Nothing

				'Switch off content when filter is changed so grids can be refreshed
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Applies the same filter-change steps; the From/To order is only checked when Filter is
	''' pressed.
	''' </summary>
	Public Sub FromDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
				End If

				'Indicate that Grid data is dirty so it can be refreshed
				Grid_DATA.CacheItem = Nothing

				'Switch off content when filter is changed so grids can be refreshed
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Applies the same filter-change steps, for the To date; the From/To order check is also left
	''' to FilterButton_Click.
	''' </summary>
	Public Sub ToDateFilterDatePicker_ValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields
				If _cfg.DataBinder.Filters_IsValid Then
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
				Else
					.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
				End If

				'Indicate that Grid data is dirty so it can be refreshed
				Grid_DATA.CacheItem = Nothing

				'Switch off content when filter is changed so grids can be refreshed
				If _cfg.IsInitialised Then
					_cfg.IsFilterButtonClicked = False
					_cfg.SetContentPanelVisibility(False)
				End If
			End With
		Catch ex As Common.Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

	''' <summary>
	''' Checks the job number against the control's bounds when focus leaves it. An out-of-range
	''' value is reported and then cleared, not clamped.
	''' </summary>
	Public Sub JobNumberFilterTextBox_Leave(sender As Object, e As EventArgs)
		With _cfg.Fields
			If .JobNumberFilterTextBox.Value Is Nothing Then Exit Sub
			If .JobNumberFilterTextBox.Value < .JobNumberFilterTextBox.MinValue Then
				MessageBoxHelper.ShowOK(String.Format("'Service Call No' cannot be less than {0:#################}", .JobNumberFilterTextBox.MinValue))
				.JobNumberFilterTextBox.Value = Nothing
			End If
			' This second check is needed because the minimum branch may have just cleared the
			' value, and comparing Nothing with MaxValue must be skipped.
			If .JobNumberFilterTextBox.Value Is Nothing Then Exit Sub
			If .JobNumberFilterTextBox.Value > .JobNumberFilterTextBox.MaxValue Then
				MessageBoxHelper.ShowOK(String.Format("'Service Call No' cannot be greater than {0:#################}", .JobNumberFilterTextBox.MaxValue))
				.JobNumberFilterTextBox.Value = Nothing
			End If
		End With
	End Sub

	''' <summary>
	''' Each bound check is guarded by IsNot Nothing, so clearing the date in the minimum branch
	''' also skips the maximum check. The bound in the message is formatted as dd/MM/yyyy.
	''' </summary>
	Public Sub FromDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
		With _cfg.Fields
			If .FromDateFilterDatePicker.Value IsNot Nothing AndAlso .FromDateFilterDatePicker.Value < .FromDateFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK(String.Format("'Service From Date' cannot be before {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MinValue))
				.FromDateFilterDatePicker.Value = Nothing
			End If
			If .FromDateFilterDatePicker.Value IsNot Nothing AndAlso .FromDateFilterDatePicker.Value > .FromDateFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK(String.Format("'Service From Date' cannot be after {0:dd/MM/yyyy}", .FromDateFilterDatePicker.MaxValue))
				.FromDateFilterDatePicker.Value = Nothing
			End If
		End With
	End Sub

	''' <summary>
	''' Applies the same bounds and clearing rules as the From date handler, for the To date picker.
	''' </summary>
	Public Sub ToDateFilterDatePicker_Leave(sender As Object, e As EventArgs)
		With _cfg.Fields
			If .ToDateFilterDatePicker.Value IsNot Nothing AndAlso .ToDateFilterDatePicker.Value < .ToDateFilterDatePicker.MinValue Then
				MessageBoxHelper.ShowOK(String.Format("'Service To Date' cannot be before {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MinValue))
				.ToDateFilterDatePicker.Value = Nothing
			End If
			If .ToDateFilterDatePicker.Value IsNot Nothing AndAlso .ToDateFilterDatePicker.Value > .ToDateFilterDatePicker.MaxValue Then
				MessageBoxHelper.ShowOK(String.Format("'Service To Date' cannot be after {0:dd/MM/yyyy}", .ToDateFilterDatePicker.MaxValue))
				.ToDateFilterDatePicker.Value = Nothing
			End If
		End With
	End Sub

#End Region 'Screen-Specific Methods

End Class
End Namespace
