' Handles the user events of a machine list screen: filter entry, applying and clearing filters,
' grid refresh, grid row actions, keyboard shortcuts, and exporting reports as PDF or Excel. Every
' handler reads and writes screen fields through the Configuration passed to the constructor, and
' uses its data binder, refresh and abort-and-close members. Filter text changes drop the grid's
' cached data, hide the content panel once the screen is initialised, and call RefreshState.
' RefreshState builds a State from that cached data and enables or disables the Excel export
' button from it. Guarded handlers record errors on the configuration and, in Finally, report a
' critical screen error when abort-and-close is set.
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Layout.Screens
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers

Namespace Machine.List
	''' <summary>
	''' Keeps no screen data of its own apart from the last computed State; everything else is read
	''' from and written to the Configuration.
	''' </summary>
	Public Class BusinessLogic

		''' <summary>
		''' Set once in the constructor and used by every handler for fields, data binder, refresh
		''' and error reporting.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Written only by RefreshState, so it stays Nothing until RefreshState has run at least
		''' once.
		''' </summary>
		Private _currentState As State
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Sub ADDSALESORDERBUTTON_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				' Opens the sales order editor as a modal dialog, passing the client currently
				' held in the filter fields; that client is Nothing after the filters are cleared.
				Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.SalesOrder.Editor.Configuration), New Screens.SalesOrder.Editor.SpawnParameters() With {.ClientID = _cfg.Fields.ClientID})
				Dim orderResult As Main.Screens.SalesOrder.Editor.Fields = CType(screenResult.Fields, Main.Screens.SalesOrder.Editor.Fields)
				' The details screen opens only when the dialog was not cancelled and it produced
				' a sales order ID; otherwise nothing else happens.
				If screenResult.Result <> DialogResult.Cancel Then
					If orderResult.SalesOrderID IsNot Nothing Then
						MainForm.OpenScreen(GetType(Screens.SalesOrder.Details.Configuration), New Screens.SalesOrder.Details.SpawnParameters() With {.SalesOrderID = orderResult.SalesOrderID}, False)
					End If
				End If
			End With
		End Sub

		Public Sub ExportMachineReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				Try
					' The PDF report gets the client and the two text filters; unlike the Excel
					' export it does not get the confirmed-order filter.
					Dim reportHelper As New CloudStreet.Reporting.Helpers.ReportHelper(New Common.Reports.Machine.Custom.Report(.ClientID, .OrderNoFilterTextBox.Value, .DBSearchTextFilterTextBox.Value))
					' A failed PDF open is reported through the helper's return value rather than
					' an exception, so its ErrorMessage is shown here.
					If reportHelper.OpenAsPDF(Nothing, Nothing) <> True Then
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
					End If

				Catch eCache As CacheItemException
					' Cache errors are logged and their user message is shown; any other exception
					' is only logged, and the user sees no message.
					MainForm.LogCustomMethodException(eCache, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Machine\Machine.List\BusinessLogic.vb", "ExportMachineReportButton_Click")

					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(eCache.UserErrorMessage, False)

				Catch ex As Exception
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Machine\Machine.List\BusinessLogic.vb", "ExportMachineReportButton_Click")
				End Try
			End With
		End Sub


		Public Sub ExportMachineExportReportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				Try
					' The Excel export takes the same three filter values as the PDF report plus
					' the IsConfirmedOrderFilter flag.
					Dim reportHelper As New CloudStreet.Reporting.Helpers.ReportHelper(New Common.Reports.MachineExport.Excel.Report(.ClientID, .OrderNoFilterTextBox.Value, .DBSearchTextFilterTextBox.Value, .IsConfirmedOrderFilter))
					If reportHelper.OpenAsExcel(Nothing, Nothing) <> True Then
						CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
					End If

				Catch eCache As CacheItemException
					MainForm.LogCustomMethodException(eCache, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Machine\Machine.List\BusinessLogic.vb", "ExportMachineExportReportButton_Click")

					CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(eCache.UserErrorMessage, False)

				Catch ex As Exception
					MainForm.LogCustomMethodException(ex, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Machine\Machine.List\BusinessLogic.vb", "ExportMachineExportReportButton_Click")
				End Try
			End With
		End Sub


		''' <summary>
		''' F11 and Alt+C return with no action here. F4 highlights the expand or the collapse
		''' button depending on the filter panel's width. Alt+F and Alt+L run the filter or clear
		''' handler only when that button's current permission is Enabled, so a shortcut cannot act
		''' through a disabled button.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F11 Then
						Exit Sub
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						Exit Sub

					ElseIf e.KeyCode = Keys.F4 Then
						' A zero-width expanded filter panel column means the panel is collapsed,
						' so the expand button is highlighted; any other width highlights the
						' collapse button.
						If CloudStreet.WinForms.Base.App.MainForm.ScreenDock.GetColumnByLayoutPanel(CloudStreet.WinForms.Constants.View.EXPANDED_FILTER_PANEL).Width = 0 Then
							_cfg.Fields.FilterPanelExpandButton.Highlight()
						Else
							_cfg.Fields.FilterPanelCollapseButton.Highlight()
						End If
						Exit Sub
					ElseIf e.Alt And e.KeyCode = Keys.F Then
						'application filter button
						If CType(.Fields.FilterPanelFilterButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							' Focus moves to the button before its click handler runs, as a mouse
							' click would; the handler gets Nothing for sender and event args.
							CType(.Fields.FilterPanelFilterButton, System.Windows.Forms.Control).Select()
							.BusinessLogic.FilterButton_Click(Nothing, Nothing)
						End If
						Exit Sub
					ElseIf e.Alt And e.KeyCode = Keys.L Then
						'clear filter button
						If CType(.Fields.FilterPanelClearButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							CType(.Fields.FilterPanelClearButton, CloudStreet.WinForms.Controls.Base.BaseControl).Select()
							.BusinessLogic.ClearFilterButton_Click(Nothing, Nothing)
						End If
						Exit Sub
					End If
				End With
			Catch ex As ScreenDataException
				' A ScreenDataException supplies its own error type and messages; any other
				' exception is recorded as an unhandled screen exception.
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
			Finally
				' Runs after either catch and reports only when abort-and-close is set, including
				' when it was set before this call.
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Machine\Machine.List\BusinessLogic.vb", "KeyDown")
			End Try
		End Sub


		''' <summary>
		''' The grid is initialised on first use. Data reloads when the screen is not yet
		''' initialised, when the grid is dirty, or when the cached grid data is not valid, as after
		''' a filter handler sets CacheItem to Nothing. After a reload the grid's dependency
		''' permission is set to Enabled.
		''' </summary>
		Public Sub RefreshGrids_GridTab(sender As Object, e As EventArgs)
			If Not _cfg.Fields.Grid.IsInitialised Then _cfg.Fields.Grid.Initialise()

			If Not _cfg.IsInitialised OrElse _cfg.Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
				_cfg.DataBinder.Refresh_Grid()
				CType(_cfg.Fields.Grid, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If

		End Sub


		Public Sub Grid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, row As GridRow)
			With _cfg.Fields
				' The button name is upper-cased before comparison, so its case does not matter;
				' names other than the edit button do nothing.
				Select Case buttonName.ToUpper
					Case "GRID_EDITMACHINEBUTTON"
						' Rows without a MachineID are ignored rather than opening an empty
						' details screen.
						If row.Value(Main.Screens.Machine.List.Fields.Grid_Columns.MachineID) Is Nothing Then Exit Sub
						App.MainForm.OpenScreen(Of Screens.Machine.Details.Configuration)(New Screens.Machine.Details.SpawnParameters() With {.MachineID = row.Value(Main.Screens.Machine.List.Fields.Grid_Columns.MachineID)})
				End Select
			End With
		End Sub

		''' <summary>
		''' Routes through Grid_ButtonClick with the edit button's name, so the same MachineID check
		''' applies; under any other permission type the double-click does nothing.
		''' </summary>
		Friend Sub Grid_RowDoubleClick(sender As Object, row As GridRow)
			With _cfg.Fields
				' A double-click stands in for the edit button when the button is Enabled. It also
				' does so when the button is ReadOnly, as long as the button is neither a data
				' action nor modal.
				If Fields.Grid_Columns.EditMachineButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse (Fields.Grid_Columns.EditMachineButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso Not Fields.Grid_Columns.EditMachineButton.IsDataAction AndAlso Not Fields.Grid_Columns.EditMachineButton.ControlPermissions.IsModal) Then Grid_ButtonClick(sender, "GRID_EDITMACHINEBUTTON", row)
			End With
		End Sub

#Region " Filter Panel Control Events "

		''' <summary>
		''' Dropping the cache before Refresh makes the grid reload with the current filters; the
		''' flag records that filtering was applied explicitly.
		''' </summary>
		Public Sub FilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				'Ensures grids are recahced on a filter change, due to no trigger for change.
				Grid_DATA.CacheItem = Nothing
				_cfg.IsFilterButtonClicked = True
				_cfg.Refresh()
			End With
		End Sub

		''' <summary>
		''' Resets the spawn parameters and all filter values, then refreshes with the applied flag
		''' False. The confirmed-order filter goes back to True, not to Nothing. The cache is
		''' cleared before Refresh so the grid reloads without the old filters.
		''' </summary>
		Public Sub ClearFilterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				'Ensure raw data isnt newly populated, but filtered data is
				Grid_DATA.CacheItem = Nothing

				'Ensures grids are recahced on a filter change, due to no trigger for change.
				_cfg.SpawnParameters = New SpawnParameters()
				.ClientID = Nothing
				.ClientIDFilterSelector.Value = Nothing
				.OrderNoFilterTextBox.Value = Nothing
				.DBSearchTextFilterTextBox.Value = Nothing
				.IsConfirmedOrderFilter = True
				_cfg.IsFilterButtonClicked = False
				_cfg.Refresh()
			End With
		End Sub

		Public Sub CollapseFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.CollapseFilterPanel(_cfg.IsContentShowing)
			' Focus moves to the control after the content panel's first control; the cast expects
			' that panel to be a TableLayoutPanel holding at least one control.
			_cfg.SelectNextControl(CType(_cfg.ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing), TableLayoutPanel).Controls(0), True)
		End Sub

		Public Sub ExpandFilterButton_Click(sender As Object, e As EventArgs)
			App.MainForm.ExpandFilterPanel(_cfg.IsContentShowing)
			' After expanding, focus moves to the first filter so the user can type straight away.
			_cfg.SelectFirstFilter()
		End Sub

#End Region

		''' <summary>
		''' The selector opens with no client preselected. On a non-cancelled result both the ID and
		''' the display name are copied into the filter; Cancel leaves the current filter as it is.
		''' </summary>
		Public Sub ClientIDFilterSelector_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			With _cfg.Fields
				Dim screenResult As ScreenResult = App.MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters() With {.ClientID = Nothing})

				If screenResult.Result <> DialogResult.Cancel Then
					.ClientID = CType(screenResult.Fields, Screens.Client.Selector.Fields).ClientID
					.ClientIDFilterSelector.Value = CType(screenResult.Fields, Screens.Client.Selector.Fields).ClientName
				End If
			End With
		End Sub

		''' <summary>
		''' The filter button's modal permission follows the data binder's filter validity. The
		''' cache is then dropped and RefreshState runs. For example, CacheItem is Nothing at that
		''' point, so GetState reports no grid data and the Excel export is disabled until filters
		''' are applied and data loads again.
		''' </summary>
		Public Sub ClientIDFilterSelector_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try

				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						CType(.FilterPanelFilterButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						CType(.FilterPanelFilterButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					'Ensures grids are recahced on a filter change, due to no trigger for change.
					Grid_DATA.CacheItem = Nothing

					' Once initialised, the results are hidden and the applied flag cleared so
					' rows from the earlier filters are not shown; text changes before
					' initialisation leave both alone.
					If _cfg.IsInitialised Then
						_cfg.IsFilterButtonClicked = False
						_cfg.SetContentPanelVisibility(False)
					End If

					RefreshState()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Machine\Machine.List\BusinessLogic.vb", "ClientIDFilterSelector_TextChanged")
			End Try
		End Sub

		''' <summary>
		''' Follows the same steps as ClientIDFilterSelector_TextChanged, for the order number
		''' filter.
		''' </summary>
		Public Sub OrderNoFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try

				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						CType(.FilterPanelFilterButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						CType(.FilterPanelFilterButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					'Ensures grids are recahced on a filter change, due to no trigger for change.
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
				_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Machine\Machine.List\BusinessLogic.vb", "OrderNoFilterTextBox_TextChanged")
			End Try
		End Sub

		''' <summary>
		''' Follows the same steps as ClientIDFilterSelector_TextChanged, for the search text
		''' filter.
		''' </summary>
		Public Sub DBSearchTextFilterTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				With _cfg.Fields
					If _cfg.DataBinder.Filters_IsValid Then
						CType(.FilterPanelFilterButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Enabled
					Else
						CType(.FilterPanelFilterButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.ModalPermissionType = PermissionType.Disabled
					End If

					'Ensures grids are recahced on a filter change, due to no trigger for change.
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
				_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Machine\Machine.List\BusinessLogic.vb", "DBSearchTextFilterTextBox_TextChanged")
			End Try
		End Sub

		''' <summary>
		''' The State holds one flag, which is True when there is no cached grid item or its data is
		''' empty; a non-empty cached result gives False.
		''' </summary>
		Protected Function GetState() As State

			With _cfg.Fields
				Dim result As New State(Grid_DATA.CacheItem Is Nothing OrElse Grid_DATA.CacheItem.Data.IsEmpty)


				Return result
			End With
		End Function

		''' <summary>
		''' Stores the new state in _currentState, which CurrentState exposes, and then reapplies
		''' permissions to the grid tab and the Excel export button.
		''' </summary>
		Public Sub RefreshState()
			Try
				With _cfg.Fields
					_currentState = GetState()

					' Reset first, then set the state permission, then apply. Applying before the
					' reset would keep a ReadOnly state left over from the previous call.
					.GridTab.ControlPermissions.ResetState()
					CType(.ExportMachineExportReportButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.ResetState()


					' With no grid data the Excel export gets a Disabled state permission; the PDF
					' export button is not changed here.
					If _currentState.HasNoGridData Then
						CType(.ExportMachineExportReportButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.StatePermissionType = PermissionType.Disabled
					End If

					CType(.ExportMachineExportReportButton, CloudStreet.WinForms.Controls.Base.BaseControl).ControlPermissions.ApplyPermissionType()
					.GridTab.ControlPermissions.ApplyPermissionType()
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
			Catch ex As Exception
				_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, , "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\Machine\Machine.List\BusinessLogic.vb", "RefreshState")
			End Try
		End Sub

	End Class

End Namespace
