' Runs the sales order details screen: its button, key, grid and field change handlers, its
' permission logic, and its save, cancel, confirm and issue actions. A field edit sets
' DataBinder.IsDirty and calls Main_RefreshControlPermissions or
' Machine_RefreshControlPermissions, which lock the rest of the application while the screen is
' dirty and enable Save only when the tab's IsValid check passes. RefreshState builds a State from
' the current field values with GetState, resets every control permission and then applies the
' status and order type rules. Actions call data layer procedures, recalculate totals and reload
' through _cfg.Refresh. Any exception inside a guarded handler flags the screen to abort and
' close.
Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports MIRELIA.Main.Screens.SalesOrder.Editor
Imports MIRELIA.Main.Screens.Supplier.Details
Imports MIRELIA.Main.Screens.Supplier.Selector
Imports MIRELIA.Main.Screens.SalesOrderLine.Editor
Namespace SalesOrder.Details


	''' <summary>
	''' Every member reaches the screen through the Configuration passed to the constructor: its
	''' Fields, DataBinder, CustomMethods, Refresh and abort methods. The class keeps no data of its
	''' own apart from _currentState and the two static dirty trackers inside the permission
	''' methods.
	''' </summary>
	Public Class BusinessLogic

		''' <summary>
		''' Set once in the constructor and read by every handler, so each event depends on the
		''' configuration given at construction.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Written only by RefreshState. RefreshState_SalesOrderLineGrid builds its own State
		''' through GetState and does not change this field.
		''' </summary>
		Private _currentState As State

		''' <summary>
		''' Returns the State from the most recent RefreshState call; before the first call it holds
		''' the default value of State.
		''' </summary>
		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		Public Sub New(ByVal config As Configuration)
			MyBase.New()
			_cfg = config
		End Sub

		''' <summary>
		''' Each tab switch reloads the whole screen through _cfg.Refresh, not just the tab that was
		''' chosen.
		''' </summary>
		Friend Sub TabChanged(ByVal sender As Object, ByVal e As EventArgs)
			_cfg.Refresh()
		End Sub

		Public Sub ADDSALESORDERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields

				' The editor opens as a modal dialog with empty spawn parameters, so it starts a
				' new order rather than editing this one.
				Dim result As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(Editor.Configuration), New Editor.SpawnParameters())
				Dim myFields As Editor.Fields = CType(result.Fields, Editor.Fields)

				' A new details screen opens only when the dialog was not cancelled and the editor
				' returned an ID. This screen is left as it was, with no refresh.
				If (result.Result <> DialogResult.Cancel) Then
					If (myFields.SalesOrderID IsNot Nothing) Then
						MainForm.OpenScreen(GetType(Configuration), New MIRELIA.Main.Screens.SalesOrder.Details.SpawnParameters() With {.SalesOrderID = myFields.SalesOrderID})
					End If
				End If
			End With
		End Sub

		Public Sub MACHINE_EDITSUPPLIERBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' OpenScreen shows the supplier as a separate screen, not a dialog, so no result
				' is read and this screen is not refreshed afterwards. The current SupplierID is
				' passed as it stands.
				App.MainForm.OpenScreen(GetType(Supplier.Details.Configuration), New Supplier.Details.SpawnParameters() With {.SupplierID = _cfg.Fields.SupplierID})
			End With
		End Sub

		Public Sub SALESORDERLINE_ADDSALESORDERLINEBUTTON_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' Lines can be added only to spare part or ancillary orders; for any other order
				' type the click does nothing. Both branches open the same line editor for the
				' current SalesOrderID.
				If (_cfg.Fields.IsSparePart = True) Then
					Dim result As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(SalesOrderLine.Editor.Configuration), New SalesOrderLine.Editor.SpawnParameters() With {.SalesOrderID = _cfg.Fields.SalesOrderID})

					' The reload is skipped while the screen has unsaved edits, so a refresh
					' cannot overwrite them. The new line then shows at the next refresh instead.
					If (_cfg.DataBinder.IsDirty = False) Then
						' The screen reloads when the dialog was not cancelled, and also after a
						' cancel when the result reports HasRowVersionValidation.
						If (result.Result <> DialogResult.Cancel) OrElse (result.HasRowVersionValidation) Then _cfg.Refresh()
					End If

				ElseIf (_cfg.Fields.IsAncillary = True) Then
					Dim result As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(SalesOrderLine.Editor.Configuration), New SalesOrderLine.Editor.SpawnParameters() With {.SalesOrderID = _cfg.Fields.SalesOrderID})

					If (_cfg.DataBinder.IsDirty = False) Then
						If (result.Result <> DialogResult.Cancel) OrElse (result.HasRowVersionValidation) Then _cfg.Refresh()
					End If
				End If

			End With
		End Sub

		Public Sub CancelSalesOrderButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' CancelSalesOrder asks the user to confirm first and refreshes the screen
				' whatever the outcome.
				_cfg.BusinessLogic.CancelSalesOrder()
			End With
		End Sub

		Public Sub ConfirmSalesOrderButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' The two flags are converted with CBool. The button is only allowed to act when
				' exactly one of them is True.
				Dim IsNotConfirmed_IsActionValid As Boolean = (CBool(.IsNotConfirmed) = True)
				Dim IsConfirmed_IsActionValid As Boolean = (CBool(.IsConfirmed) = True)
				' BoolCount counts the True values. For example, IsNotConfirmed True and
				' IsConfirmed False gives 1 and the action goes ahead. Both False gives 0 and both
				' True gives 2, and either of those counts stops the click with an error.
				Dim buttonEnabledCount As Integer = GeneralHelpers.BoolCount(IsNotConfirmed_IsActionValid, IsConfirmed_IsActionValid)

				If (buttonEnabledCount <> 1) Then
					Dim msg As String = String.Empty
					If (buttonEnabledCount = 0) Then msg = "There is no valid action for this button"
					If (buttonEnabledCount > 1) Then msg = "There is more than one valid action for this button"
					' The inconsistency is logged and also shown to the user, and the method
					' returns before any data layer call.
					MainForm.LogScreenRuntimeError(msg)

					MessageBoxHelper.ShowOK(msg)
					Return
				End If

				' Both flags lead to the same ConfirmSalesOrder call, which reads IsNotConfirmed
				' and IsConfirmed again to choose between confirming and reopening. Because the
				' count is exactly 1, only one of these two lines runs.
				If IsNotConfirmed_IsActionValid Then _cfg.BusinessLogic.ConfirmSalesOrder()
				If IsConfirmed_IsActionValid Then _cfg.BusinessLogic.ConfirmSalesOrder()
			End With
		End Sub

		Public Sub IssueRequisitionButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' IssueRequisition runs the data layer procedure and then the email custom method,
				' and it refreshes the screen on both success and failure.
				_cfg.BusinessLogic.IssueRequisition()
			End With
		End Sub

		Public Sub IssueQuotationButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields
				' IssueQuotation follows the same steps as the requisition, using the quotation
				' procedure and email method.
				_cfg.BusinessLogic.IssueQuotation()
			End With
		End Sub

		''' <summary>
		''' Keyboard shortcuts for the Main and Machine tabs: F7 and F8 move between fields, F12 and
		''' F11 focus the tab's Save and Cancel buttons, and Alt+S and Alt+C run them. Errors go
		''' through the same abort handling as the field handlers.
		''' </summary>
		Public Sub KeyDown(ByVal e As KeyEventArgs)

			Try

				With _cfg

					If (e.KeyCode = Keys.F7) Then     'Selects the next Field
						' F7 and F8 differ only in the second argument passed to
						' SelectNextControl.
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					ElseIf (e.KeyCode = Keys.F8) Then     'Selects the previous Field
						_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					ElseIf (e.KeyCode = Keys.F12) Then     'Selects the Save Icon
						' Only the "Main" and "Machine" tab names are checked, so on the
						' SalesOrderLine tab F12 and F11 do nothing.
						If (.Fields.Tabs.SelectedTab = "Main") Then _cfg.Fields.MainSaveButton.Select()
						If (.Fields.Tabs.SelectedTab = "Machine") Then _cfg.Fields.MachineSaveButton.Select()
					ElseIf (e.Alt = True) And (e.KeyCode = Keys.S) Then     'Saves the record - just like you clicked Save
						' Alt+S saves only when the tab's save button is enabled and that tab is
						' selected. Selecting the button first moves focus off the field being
						' edited, so that field's Validated handler can run before the save reads
						' the values.
						If (.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) AndAlso (.Fields.Tabs.SelectedTab = "Main") Then
							.Fields.MainSaveButton.Select()
							' Nothing is passed for sender and e. MainSaveButton_Click does not
							' use them and checks the button permission again itself.
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If
						If (.Fields.MachineSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) AndAlso (.Fields.Tabs.SelectedTab = "Machine") Then
							.Fields.MachineSaveButton.Select()
							.BusinessLogic.MachineSaveButton_Click(Nothing, Nothing)
						End If
					ElseIf (e.KeyCode = Keys.F11) Then     'Selects the Cancel Icon
						' F11 only moves focus to the Cancel button; Alt+C is the key that
						' actually cancels.
						If (.Fields.Tabs.SelectedTab = "Main") Then _cfg.Fields.MainCancelButton.Select()
						If (.Fields.Tabs.SelectedTab = "Machine") Then _cfg.Fields.MachineCancelButton.Select()
					ElseIf (e.Alt = True) And (e.KeyCode = Keys.C) Then     'Cancels the record - just like you clicked Cancel
						' Both tabs call the same CancelButton_Click, which chooses between
						' closing and refreshing by SalesOrderID, not by tab.
						If (.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) AndAlso (.Fields.Tabs.SelectedTab = "Main") Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
						If (.Fields.MachineCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) AndAlso (.Fields.Tabs.SelectedTab = "Machine") Then
							.Fields.MachineCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If

				End With

			Catch ex As ScreenDataException
				' A ScreenDataException passes its error type, message, parameter text and user
				' message on to the abort. Any other exception is passed as the exception itself,
				' with the numeric code 19.
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				' The Finally block runs on success as well. It escalates to ScreenCriticalError
				' only when the abort flag is set, and each guarded handler below ends the same
				' way.
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		Public Sub RefreshGrids_SalesOrderLineTab(ByVal sender As Object, ByVal e As EventArgs)

			' The grid is initialised on first use, so it costs nothing until the SalesOrderLine
			' tab is shown.
			If Not (_cfg.Fields.SalesOrderLineGrid.IsInitialised = True) Then
				_cfg.Fields.SalesOrderLineGrid.Initialise()
			End If

			' The edit button's permission is recalculated on every visit, even when the grid data
			' is not reloaded.
			_cfg.BusinessLogic.RefreshState_SalesOrderLineGrid()

			' Rows are reloaded when the screen is not yet initialised, the grid is marked dirty,
			' or SalesOrderLineGrid_DATA reports it is not valid. Otherwise the rows already
			' loaded are kept. The grid's dependency permission is set to Enabled only on the
			' reload path.
			If (_cfg.IsInitialised = False) OrElse (_cfg.Fields.SalesOrderLineGrid.IsDirty = True) OrElse (SalesOrderLineGrid_DATA.IsValid() = False) Then
				_cfg.DataBinder.Refresh_SalesOrderLineGrid()
				_cfg.Fields.SalesOrderLineGrid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
			End If

		End Sub

		Public Sub RefreshState_SalesOrderLineGrid()

			Try

				With _cfg.Fields

					' Builds a fresh State from the current fields; _currentState is not updated
					' here.
					Dim screenState As State = GetState()

					' Both permissions are reset first so that a Disabled from an earlier Confirmed or
					' Installed state does not persist.
					_cfg.Fields.SalesOrderLineGrid.ControlPermissions.ResetState()
					Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.ResetState()

					' The edit button is Disabled only for Confirmed or Installed orders. Any
					' other status leaves it at the reset value.
					If (screenState.OrderStatusID_Confirmed = True) Then Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
					If (screenState.OrderStatusID_Installed = True) Then Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.StatePermissionType = PermissionType.Disabled
					' Only the edit button's permission is applied here.
					Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.ApplyPermissionType()

				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		Public Sub SalesOrderLineGrid_ButtonClick(ByVal sender As Object, ByVal buttonName As String, ByVal row As Grids.GridRow)

			With _cfg.Fields

				' The button is identified by its name string, which must match exactly the name
				' the grid passes in.
				Select Case buttonName
					Case "SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON"
						' A row without a SalesOrderLineID, such as an empty row, is ignored.
						If (row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID) Is Nothing) Then Return
						' The line ID is read from the row and converted to Integer? for the
						' editor's spawn parameters.
						Dim result As ScreenResult = CloudStreet.WinForms.Base.App.MainForm.OpenDialog(GetType(SalesOrderLine.Editor.Configuration), New SalesOrderLine.Editor.SpawnParameters() With {.SalesOrderLineID = CType(row.Value(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID), Integer?)})
						' Here the reload does not depend on DataBinder.IsDirty. It runs after any
						' non-cancelled edit, or when the result reports HasRowVersionValidation.
						If (result.Result <> DialogResult.Cancel) OrElse (result.HasRowVersionValidation) Then _cfg.Refresh()

					' Other button names fall through with no action.
					Case Else 'A custom button clicked
				End Select

			End With
		End Sub

		Friend Sub SalesOrderLineGrid_RowDoubleClick(ByVal sender As Object, ByVal row As Grids.GridRow)
			With _cfg.Fields
				' A double-click counts as an edit when the edit button is Enabled, or when it is
				' ReadOnly, is not a data action and is not modal. Any other permission blocks the
				' double-click.
				If (Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled) OrElse
				   (Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
				    Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.IsDataAction = False AndAlso Fields.SalesOrderLineGrid_Columns.EditSalesOrderLineButton.ControlPermissions.IsModal() = False) Then
					' Routes through the button path so the empty-row check and the refresh rule
					' are shared.
					SalesOrderLineGrid_ButtonClick(sender, "SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON", row)
				End If
			End With
		End Sub

		Public Sub SupplierIDSelectorButton_Click(ByVal sender As Object, ByVal e As EventArgs)
			With _cfg.Fields

				' The selector opens with SupplierID Nothing, so nothing is preselected.
				Dim result As ScreenResult = MainForm.OpenDialog(GetType(Supplier.Selector.Configuration), New Supplier.Selector.SpawnParameters() With {.SupplierID = Nothing})

				If (result.Result <> DialogResult.Cancel) Then
					' The old value is kept to decide afterwards whether a change really happened.
					Dim previousSupplierID As System.Nullable(Of Integer) = .SupplierID
					' Events are suppressed so that setting the ID and the selector text does not
					' raise the change handlers on their own. The handler is called once below,
					' and only when the ID actually differs from previousSupplierID.
					WFSV.IsSuppressEvents = True
					' Both the ID and the displayed name are taken from the selector's Fields, so
					' the two stay in step.
					.SupplierID = CType(result.Fields, Supplier.Selector.Fields).SupplierID
					.SupplierIDSelector.Value = CType(result.Fields, Supplier.Selector.Fields).SupplierName
					WFSV.IsSuppressEvents = False

					' With nullable Integers, <> returns Nothing when either side is Nothing, and
					' If treats that as False. That is why the last two terms are needed. From
					' Nothing to 7, the first term is Nothing and the second is True, so the
					' handler runs. From 7 to 7, all three terms are False and the screen is not
					' marked dirty.
					If (previousSupplierID <> .SupplierID) OrElse (previousSupplierID Is Nothing AndAlso .SupplierID IsNot Nothing) OrElse (previousSupplierID IsNot Nothing AndAlso .SupplierID Is Nothing) Then _cfg.BusinessLogic.SupplierIDSelector_TextChanged(sender, e)
				End If

			End With
		End Sub

		''' <summary>
		''' Changing the client reloads the RequestedBy contact list for that client and clears any
		''' contact chosen earlier.
		''' </summary>
		Public Sub ClientID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					' Cleared first so a contact from the previous client cannot stay selected.
					.RequestedByContactIDComboBox.SelectedValue = Nothing

					If .ClientID IsNot Nothing Then

						' With a client present, the contact combo's dependency permission is
						' Enabled; without one it becomes ReadOnly below.
						.RequestedByContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

						' The list is stored in SCREENDATA for the combo. The second argument is
						' True only for an order not yet saved, that is when SalesOrderID is
						' Nothing.
						SCREENDATA.RequestedByContactIDComboBox_CACHEITEM = APSV.DataLayer.Contact_SimpleList.Get(.ClientID, _cfg.Fields.SalesOrderID Is Nothing, Nothing)
						' A failed load becomes a ScreenDataException, which the Catch below turns
						' into an abort of the screen.
						If (SCREENDATA.RequestedByContactIDComboBox_CACHEITEM.Success = False) Then Throw New ScreenDataException(SCREENDATA.RequestedByContactIDComboBox_CACHEITEM)

						' Events are suppressed while the combo is filled, so its
						' SelectedValueChanged handler does not mark the screen dirty during the
						' load.
						WFSV.IsSuppressEvents = True
						.RequestedByContactIDComboBox.Initialize(SCREENDATA.RequestedByContactIDComboBox_CACHEITEM.Data, Contact_SimpleList.Fields.CONTACTID, Contact_SimpleList.Fields.CONTACTSHORTNAME)
						WFSV.IsSuppressEvents = False

					Else
						.RequestedByContactIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Same cascade as ClientID_TextChanged: a SalesOrderID change reloads the sale types
		''' allowed for that order. Machine_IsValid requires a sale type, so clearing the combo here
		''' leaves Machine save disabled until one is chosen again.
		''' </summary>
		Public Sub SalesOrderID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					.SaleTypeIDComboBox.SelectedValue = Nothing

					If .SalesOrderID IsNot Nothing Then

						.SaleTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

						' The cache item is replaced on each call; a failed load is thrown below
						' and aborts the screen.
						SCREENDATA.SaleTypeIDComboBox_CACHEITEM = APSV.DataLayer.SaleType_BySalesOrder.Get(.SalesOrderID)
						If (SCREENDATA.SaleTypeIDComboBox_CACHEITEM.Success = False) Then Throw New ScreenDataException(SCREENDATA.SaleTypeIDComboBox_CACHEITEM)
						WFSV.IsSuppressEvents = True
						.SaleTypeIDComboBox.Initialize(SCREENDATA.SaleTypeIDComboBox_CACHEITEM.Data, SaleType_BySalesOrder.Fields.SALETYPEID, SaleType_BySalesOrder.Fields.SALETYPENAME)
						WFSV.IsSuppressEvents = False

					Else
						' With no SalesOrderID the sale type combo becomes ReadOnly.
						.SaleTypeIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Each Main tab field handler marks the screen dirty and recalculates the Main tab
		''' permissions. For example, the first edit on a clean screen flips the dirty state, which
		''' makes the main form modal and locks the menus, the other tabs and the order action
		''' buttons.
		''' </summary>
		Public Sub ActualDeliveryDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' The exchange return dates can only be edited while the service exchange box is checked;
		''' RefreshState locks them through IsNotServiceExchange.
		''' </summary>
		Public Sub ActualExchangeReturnDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub CustomerOrderNoTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' DeliveryTotal, like the other Main fields here, does not affect Main_IsValid, so editing
		''' it enables Save whenever the three required fields are already filled.
		''' </summary>
		Public Sub DeliveryTotalTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub InvoicingInstructionsTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Unchecking clears both exchange return dates before the screen is marked dirty, so
		''' saving cannot keep dates for an order that is not a service exchange.
		''' </summary>
		Public Sub IsServiceExchangeCheckBox_ToggleStateChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					If (Not _cfg.Fields.IsServiceExchangeCheckBox.IsChecked) Then _cfg.Fields.ActualExchangeReturnDateDatePicker.Value = Nothing
					If (Not _cfg.Fields.IsServiceExchangeCheckBox.IsChecked) Then _cfg.Fields.ScheduledExchangeReturnDateDatePicker.Value = Nothing

					_cfg.DataBinder.IsDirty = True
					' The permission refresh runs before RefreshState, so the modal lock is in
					' place before the field permissions are rebuilt.
					Main_RefreshControlPermissions(UserInteractionType.Entry)
					' RefreshState reads the checkbox again through GetState. Unchecked makes
					' IsNotServiceExchange True and locks both exchange date pickers; checked
					' unlocks them unless the order status locks them.
					RefreshState()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' The order date is one of the three fields Main_IsValid requires. Clearing it leaves Save
		''' disabled while Cancel stays enabled because the screen is dirty.
		''' </summary>
		Public Sub OrderDateTimeDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub OrderNoTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Scheduled delivery date edits follow the same dirty and permission path as the other
		''' Main fields.
		''' </summary>
		Public Sub ScheduledDeliveryDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub ScheduledExchangeReturnDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub SpecialInstructionsTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Picks made by the user mark the screen dirty. The load in ClientID_TextChanged runs with
		''' events suppressed and does not reach here through that load.
		''' </summary>
		Public Sub RequestedByContactIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Machine tab handlers call Machine_RefreshControlPermissions, which keeps its own dirty
		''' tracker and leaves the Machine tab, not the Main tab, usable while dirty.
		''' </summary>
		Public Sub DefaultEngineerUIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub DeliveryOptionIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub InstallationPackTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub InstallationPackSentDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MachineControlSystemIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MachineCustomerPriceTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MachineDiscountPercentTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Changing the machine range clears the model and reloads the models for the new range. A
		''' cleared range makes the model combo ReadOnly. In both cases Machine_IsValid stays False
		''' until a model is chosen.
		''' </summary>
		Public Sub MachineRangeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields
					.MachineModelIDComboBox.SelectedValue = Nothing

					If .MachineRangeIDComboBox.SelectedValue IsNot Nothing Then

						.MachineModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Enabled

						' The first and third arguments are Nothing, the second is True for an
						' order not yet saved, and the last is the range selected, which filters
						' the models.
						SCREENDATA.MachineModelIDComboBox_CACHEITEM = APSV.DataLayer.MachineModel.Get(Nothing, _cfg.Fields.SalesOrderID Is Nothing, Nothing, .MachineRangeIDComboBox.SelectedValue)
						If (SCREENDATA.MachineModelIDComboBox_CACHEITEM.Success = False) Then Throw New ScreenDataException(SCREENDATA.MachineModelIDComboBox_CACHEITEM)

						WFSV.IsSuppressEvents = True
						' Model IDs and model numbers fill the combo while events are suppressed,
						' so MachineModelIDComboBox_SelectedValueChanged does not run during the
						' load.
						.MachineModelIDComboBox.Initialize(SCREENDATA.MachineModelIDComboBox_CACHEITEM.Data, Global.MIRELIA.Common.DAL.Silos.MachineModel.Fields.MACHINEMODELID, Global.MIRELIA.Common.DAL.Silos.MachineModel.Fields.MACHINEMODELNUMBER)
						WFSV.IsSuppressEvents = False

					Else
						.MachineModelIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
					End If

					' The ClientID and SalesOrderID cascades do not mark the screen dirty, but
					' this one does, after the model list has been rebuilt.
					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MachineSupplierPriceTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub MazakPOTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub SerialNoTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub SpecificationDetailsTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' Also called directly from SupplierIDSelectorButton_Click after events were suppressed,
		''' so a selection marks the screen dirty only once and only when the ID differed.
		''' </summary>
		Public Sub SupplierIDSelector_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub WarrantyEndDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub WarrantyPeriodTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Public Sub WarrantyStartDateDatePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' The model is one of the five fields Machine_IsValid requires, so choosing one can enable
		''' Machine save.
		''' </summary>
		Public Sub MachineModelIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		''' <summary>
		''' The sale type is required by Machine_IsValid, although it is loaded from the
		''' SalesOrderID cascade.
		''' </summary>
		Public Sub SaleTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
			Try
				With _cfg.Fields

					_cfg.DataBinder.IsDirty = True
					Machine_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub


		''' <summary>
		''' Runs the custom warranty period check only when the text differs from the value stored
		''' by the last ResetPrevText call.
		''' </summary>
		Public Sub WarrantyPeriodTextBox_Validated(ByVal sender As Object, ByVal e As EventArgs)

			Try

				With _cfg.Fields

					If (.WarrantyPeriodTextBox.HasTextChanged = False) Then Return

					' The result is kept on _cfg.CustomMethodResult. A result that flags a screen
					' data exception aborts the screen through the Catch below; a message alone is
					' shown and the method continues.
					_cfg.CustomMethodResult = _cfg.CustomMethods.WarrantyPeriodTextBox_Validated(sender, e)
					If (_cfg.CustomMethodResult.IsScreenDataException = True) Then Throw New ScreenDataException(_cfg.CustomMethodResult)
					If (_cfg.CustomMethodResult.HasMessage) Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					' Stores the current text as the new baseline, so leaving the field again
					' without editing skips the custom method.
					.WarrantyPeriodTextBox.ResetPrevText()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Same steps as the warranty period check, for the warranty start date.
		''' </summary>
		Public Sub WarrantyStartDateDatePicker_Validated(ByVal sender As Object, ByVal e As EventArgs)

			Try

				With _cfg.Fields

					If (.WarrantyStartDateDatePicker.HasTextChanged = False) Then Return

					_cfg.CustomMethodResult = _cfg.CustomMethods.WarrantyStartDateDatePicker_Validated(sender, e)
					If (_cfg.CustomMethodResult.IsScreenDataException = True) Then Throw New ScreenDataException(_cfg.CustomMethodResult)
					If (_cfg.CustomMethodResult.HasMessage) Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
					.WarrantyStartDateDatePicker.ResetPrevText()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub

		''' <summary>
		''' Recalculates the Main tab's lock, Save and Cancel states. Save is enabled only when the
		''' screen is dirty and Main_IsValid passes. Cancel is enabled when the screen is dirty or
		''' the order is not yet saved. For example, a new order with nothing typed has Save
		''' disabled and Cancel enabled.
		''' </summary>
		Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

			' A Static local in an instance method keeps its value across calls for this instance
			' and starts False. It stores the dirty value last applied, so the costly lock and
			' unlock block runs only on a change of state, not on every keystroke.
			Static hasPreviouslySetDirtyFields As Boolean

			With _cfg.Fields

				'See if the Screen is Dirty
				Dim CurrentIsDirty As Boolean = _cfg.DataBinder.IsDirty

				'Start by setting isValid to True, only set it to false if any field fails its required test
				Dim CurrentIsValid As Boolean = True

				'Call IsValid
				If Main_IsValid() = False Then CurrentIsValid = False

				'If anything has changed then Deal with Permissions and Modality
				If (CurrentIsDirty <> hasPreviouslySetDirtyFields) Then

					'Record the last value of IsDirty
					hasPreviouslySetDirtyFields = CurrentIsDirty

					' The main form's modal flag follows the dirty state directly.
					App.MainForm.IsModal = CurrentIsDirty

					'Depending on the state of the screen either restrict other windows or restore them
					Dim SetNonActiveWindowsAccessType As PermissionType
					Dim SetScreenButtonsAccessType As PermissionType
					' While dirty, other windows and menus become ReadOnly and the order action
					' buttons become Disabled. Once clean again, all of them go back to Enabled.
					If CurrentIsDirty = True Then
						SetNonActiveWindowsAccessType = PermissionType.ReadOnly
						SetScreenButtonsAccessType = PermissionType.Disabled
					Else
						SetNonActiveWindowsAccessType = PermissionType.Enabled
						SetScreenButtonsAccessType = PermissionType.Enabled
					End If

					App.MainForm.SetNonActiveWindows(SetNonActiveWindowsAccessType)

					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = SetNonActiveWindowsAccessType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = SetNonActiveWindowsAccessType
					' "Main" is excluded so the tab being edited stays usable while the Machine
					' and SalesOrderLine tabs become ReadOnly.
					SetScreenTabModalPermissionType("Main", SetNonActiveWindowsAccessType)
					' The action buttons are Disabled while there are unsaved edits, so no status
					' change runs on data that has not been saved.
					.AddSalesOrderButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType
					.CancelSalesOrderButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType
					.ConfirmSalesOrderButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType
					.IssueRequisitionButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType
					.IssueQuotationButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType

				End If

				'Now consider the Save Button [Main]
				If (CurrentIsDirty = True) AndAlso (CurrentIsValid = True) Then .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

				'Finally the Cancel Button [Main]
				If (CurrentIsDirty = True) OrElse (.SalesOrderID Is Nothing) Then .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

			End With

		End Sub

		''' <summary>
		''' Machine tab version of Main_RefreshControlPermissions. It keeps its own tracker, leaves
		''' the Machine tab usable, also locks Machine_EditSupplierButton, and bases Save on
		''' Machine_IsValid.
		''' </summary>
		Public Sub Machine_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)

			' Kept apart from the Main tracker, so a change of state seen by one method does not
			' count as a change for the other.
			Static hasPreviouslySetModalFields As Boolean

			With _cfg.Fields

				'See if the Screen is Dirty
				Dim CurrentIsDirty As Boolean = _cfg.DataBinder.IsDirty

				'Start by setting isValid to True, only set it to false if any field fails its required test
				Dim CurrentIsValid As Boolean = True

				'Call IsValid
				If Machine_IsValid() = False Then CurrentIsValid = False

				'If anything has changed then Deal with Permissions and Modality
				If (CurrentIsDirty <> hasPreviouslySetModalFields) Then

					'Record the last value of IsDirty
					hasPreviouslySetModalFields = CurrentIsDirty

					App.MainForm.IsModal = CurrentIsDirty

					'Depending on the state of the screen either restrict other windows or restore them
					Dim SetNonActiveWindowsAccessType As PermissionType
					Dim SetScreenButtonsAccessType As PermissionType
					If CurrentIsDirty = True Then
						SetNonActiveWindowsAccessType = PermissionType.ReadOnly
						SetScreenButtonsAccessType = PermissionType.Disabled
					Else
						SetNonActiveWindowsAccessType = PermissionType.Enabled
						SetScreenButtonsAccessType = PermissionType.Enabled
					End If

					App.MainForm.SetNonActiveWindows(SetNonActiveWindowsAccessType)

					App.MainForm.LeftMenu.ControlPermissions.ModalPermissionType = SetNonActiveWindowsAccessType
					App.MainForm.TopMenu.ControlPermissions.ModalPermissionType = SetNonActiveWindowsAccessType
					' "Machine" is excluded, so Main and SalesOrderLine are the tabs that become
					' ReadOnly.
					SetScreenTabModalPermissionType("Machine", SetNonActiveWindowsAccessType)
					.AddSalesOrderButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType
					.CancelSalesOrderButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType
					.ConfirmSalesOrderButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType
					.IssueRequisitionButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType
					.IssueQuotationButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType
					' The supplier edit button is locked as well, so the supplier screen cannot be
					' opened while the Machine tab has unsaved edits.
					.Machine_EditSupplierButton.ControlPermissions.ModalPermissionType = SetScreenButtonsAccessType

				End If

				'Now consider the Save Button [Machine]
				If (CurrentIsDirty = True) AndAlso (CurrentIsValid = True) Then .MachineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .MachineSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

				'Finally the Cancel Button [Machine]
				If (CurrentIsDirty = True) OrElse (.SalesOrderID Is Nothing) Then .MachineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled Else .MachineCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled

			End With

		End Sub

		''' <summary>
		''' Sets the modal permission on each of the three tabs whose name is not the one given. For
		''' example, "Machine" updates Main and SalesOrderLine and leaves Machine alone.
		''' </summary>
		Friend Sub SetScreenTabModalPermissionType(ByVal excludeScreenTab As String, ByVal permissionType As PermissionType)
			With _cfg.Fields
				If excludeScreenTab <> "Main" Then .MainTab.ControlPermissions.ModalPermissionType = permissionType
				If excludeScreenTab <> "Machine" Then .MachineTab.ControlPermissions.ModalPermissionType = permissionType
				If excludeScreenTab <> "SalesOrderLine" Then .SalesOrderLineTab.ControlPermissions.ModalPermissionType = permissionType
			End With
		End Sub

		''' <summary>
		''' Only ClientID, OrderTypeID and the order date are required. The result is used only to
		''' enable or disable the Main Save button.
		''' </summary>
		Public Function Main_IsValid() As Boolean

			With _cfg.Fields
				If (.ClientID Is Nothing) Then Return False
				If (.OrderTypeID Is Nothing) Then Return False
				If (.OrderDateTimeDateTimePicker.Value Is Nothing) Then Return False
			End With

			Return True

		End Function

		''' <summary>
		''' All five Machine tab selections must be present. SupplierID comes from the selector
		''' dialog, not from a combo.
		''' </summary>
		Public Function Machine_IsValid() As Boolean

			With _cfg.Fields
				If (.MachineControlSystemIDComboBox.SelectedValue Is Nothing) Then Return False
				If (.MachineRangeIDComboBox.SelectedValue Is Nothing) Then Return False
				If (.SupplierID Is Nothing) Then Return False
				If (.MachineModelIDComboBox.SelectedValue Is Nothing) Then Return False
				If (.SaleTypeIDComboBox.SelectedValue Is Nothing) Then Return False
			End With

			Return True

		End Function

		''' <summary>
		''' Turns the current field values into the flags that RefreshState and
		''' RefreshState_SalesOrderLineGrid test. Nothing is read from the database here.
		''' </summary>
		Protected Function GetState() As State

			Dim OUTState As State

			With _cfg.Fields
				' IsAdd and IsUpdate are always opposite, both based only on whether SalesOrderID
				' exists.
				Dim OUTState_IsAdd As Boolean = (.SalesOrderID Is Nothing)
				Dim OUTState_IsUpdate As Boolean = (.SalesOrderID IsNot Nothing)
				Dim OUTState_IsNotServiceExchange As Boolean = GeneralHelpers.ExactMatch(.IsServiceExchangeCheckBox.IsChecked, False)
				' True for an order whose type is not 1 and that has no lines. For example, type 2
				' with HasSalesOrderLine False gives True, which disables Confirm and both Issue
				' buttons.
				Dim OUTState_NoLineItem As Boolean = (Not GeneralHelpers.ExactMatch(.OrderTypeID, 1) AndAlso Not .HasSalesOrderLine)
				' True for a type 1 order without a MachineID; any other type gives False.
				Dim OUTState_NoMachineID As Boolean = (GeneralHelpers.ExactMatch(.OrderTypeID, 1) AndAlso .MachineID Is Nothing)
				' Statuses 3, 4 and 5 are Confirmed, Installed and Cancelled, as the flags below
				' show. Any other status, for example 1 or 6, makes this True.
				Dim OUTState_Open As Boolean = (Not GeneralHelpers.ExactMatch(.OrderStatusID, 3) AndAlso .OrderStatusID <> 4 AndAlso .OrderStatusID <> 5)
				Dim OUTState_OrderStatusID_Cancelled As Boolean = GeneralHelpers.ExactMatch(.OrderStatusID, 5)
				Dim OUTState_OrderStatusID_Confirmed As Boolean = GeneralHelpers.ExactMatch(.OrderStatusID, 3)
				Dim OUTState_OrderStatusID_Installed As Boolean = GeneralHelpers.ExactMatch(.OrderStatusID, 4)
				' OrderStatusIsOpenOrRequest needs both parts: an order of type 2 or 3 with status 6 or 1.
				' For example, type 1 with status 1 leaves it False.
				Dim OUTState_OrderStatusIsOpenOrRequest As Boolean = ((.OrderTypeID = 3 OrElse .OrderTypeID = 2) AndAlso (.OrderStatusID = 6 OrElse .OrderStatusID = 1))
				' The State constructor takes its values by position, so this order must match it.
				' The last three arguments are the type 2, type 1 and type 3 matches.
				OUTState = New State(
				 OUTState_IsAdd, OUTState_IsUpdate, OUTState_IsNotServiceExchange, OUTState_NoLineItem, OUTState_NoMachineID, OUTState_Open, OUTState_OrderStatusID_Cancelled, OUTState_OrderStatusID_Confirmed, OUTState_OrderStatusID_Installed, OUTState_OrderStatusIsOpenOrRequest, GeneralHelpers.ExactMatch(.OrderTypeID, 2), GeneralHelpers.ExactMatch(.OrderTypeID, 1), GeneralHelpers.ExactMatch(.OrderTypeID, 3))
			End With

			Return OUTState

		End Function

		''' <summary>
		''' Recalculates _currentState, resets every state permission, applies the status and type
		''' rules, then pushes the result to each control. The order reset, rules, apply must be
		''' kept.
		''' </summary>
		Public Sub RefreshState()

			Try
				With _cfg.Fields

					_currentState = GetState()

					' Every permission is reset before the rules below are applied, so a Disabled or
					' ReadOnly from an earlier state does not stay after the status changes.
					.MainTab.ControlPermissions.ResetState()
					.MachineTab.ControlPermissions.ResetState()
					.SalesOrderLineTab.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .MachineTab.Name Then .MachineTab.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.ResetState()
					If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineTab.ControlPermissions.ResetState()


					' Every field and button is reset here, so a control missing from this list
					' would keep its permission from the previous state.
					.ActualDeliveryDateDatePicker.ControlPermissions.ResetState()
					.ActualExchangeReturnDateDatePicker.ControlPermissions.ResetState()
					.CustomerOrderNoTextBox.ControlPermissions.ResetState()
					.DeliveryTotalTextBox.ControlPermissions.ResetState()
					.InvoicingInstructionsTextBox.ControlPermissions.ResetState()
					.IsServiceExchangeCheckBox.ControlPermissions.ResetState()
					.OrderDateTimeDateTimePicker.ControlPermissions.ResetState()
					.OrderNoTextBox.ControlPermissions.ResetState()
					.ScheduledDeliveryDateDatePicker.ControlPermissions.ResetState()
					.ScheduledExchangeReturnDateDatePicker.ControlPermissions.ResetState()
					.SpecialInstructionsTextBox.ControlPermissions.ResetState()
					.RequestedByContactIDComboBox.ControlPermissions.ResetState()
					.DefaultEngineerUIDComboBox.ControlPermissions.ResetState()
					.DeliveryOptionIDComboBox.ControlPermissions.ResetState()
					.InstallationPackTextBox.ControlPermissions.ResetState()
					.InstallationPackSentDateDatePicker.ControlPermissions.ResetState()
					.MachineControlSystemIDComboBox.ControlPermissions.ResetState()
					.MachineCustomerPriceTextBox.ControlPermissions.ResetState()
					.MachineDiscountPercentTextBox.ControlPermissions.ResetState()
					.MachineRangeIDComboBox.ControlPermissions.ResetState()
					.MachineSupplierPriceTextBox.ControlPermissions.ResetState()
					.MazakPOTextBox.ControlPermissions.ResetState()
					.SerialNoTextBox.ControlPermissions.ResetState()
					.SpecificationDetailsTextBox.ControlPermissions.ResetState()
					.SupplierIDSelector.ControlPermissions.ResetState()
					.SupplierIDSelector_Button.ControlPermissions.ResetState()
					.WarrantyEndDateDatePicker.ControlPermissions.ResetState()
					.WarrantyPeriodTextBox.ControlPermissions.ResetState()
					.WarrantyStartDateDatePicker.ControlPermissions.ResetState()
					.MachineModelIDComboBox.ControlPermissions.ResetState()
					.SaleTypeIDComboBox.ControlPermissions.ResetState()
					.AddSalesOrderButton.ControlPermissions.ResetState()
					.CancelSalesOrderButton.ControlPermissions.ResetState()
					.ConfirmSalesOrderButton.ControlPermissions.ResetState()
					.IssueRequisitionButton.ControlPermissions.ResetState()
					.IssueQuotationButton.ControlPermissions.ResetState()
					.Machine_EditSupplierButton.ControlPermissions.ResetState()
					.SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.ResetState()

					' Each rule only sets ReadOnly or Disabled, and Enabled comes from the reset above. The
					' order of rules within one control therefore does not matter; any matching
					' rule locks the control.
					If _currentState.OrderStatusID_Cancelled Then .ActualDeliveryDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .ActualDeliveryDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .ActualDeliveryDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					' This rule and the one on ScheduledExchangeReturnDateDatePicker lock the
					' exchange dates whenever the box is unchecked, in addition to the status
					' locks.
					If _currentState.IsNotServiceExchange Then .ActualExchangeReturnDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Cancelled Then .ActualExchangeReturnDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .ActualExchangeReturnDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .ActualExchangeReturnDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					' The customer order number is locked only for Cancelled orders, so it stays
					' editable when Confirmed or Installed.
					If _currentState.OrderStatusID_Cancelled Then .CustomerOrderNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Cancelled Then .DeliveryTotalTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .DeliveryTotalTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .DeliveryTotalTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Cancelled Then .InvoicingInstructionsTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .InvoicingInstructionsTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .InvoicingInstructionsTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Cancelled Then .IsServiceExchangeCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .IsServiceExchangeCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .IsServiceExchangeCheckBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Cancelled Then .OrderDateTimeDateTimePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .OrderDateTimeDateTimePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .OrderDateTimeDateTimePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					' The order number is locked when Open, Cancelled or Installed, or for the
					' Machine order type. Open covers every status other than 3, 4 and 5, so the
					' box is editable only for a Confirmed order of another type.
					If _currentState.Open Then .OrderNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Cancelled Then .OrderNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .OrderNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderTypeID_Machine Then .OrderNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Cancelled Then .RequestedByContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .RequestedByContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .RequestedByContactIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Cancelled Then .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .ScheduledDeliveryDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.IsNotServiceExchange Then .ScheduledExchangeReturnDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Cancelled Then .ScheduledExchangeReturnDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .ScheduledExchangeReturnDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .ScheduledExchangeReturnDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Cancelled Then .SpecialInstructionsTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .SpecialInstructionsTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .SpecialInstructionsTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					' The Machine tab fields are locked for Confirmed or Installed only. A
					' Cancelled order has its Machine tab disabled further down instead.
					If _currentState.OrderStatusID_Confirmed Then .DefaultEngineerUIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .DefaultEngineerUIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .DeliveryOptionIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .DeliveryOptionIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .InstallationPackTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .InstallationPackTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .InstallationPackSentDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .InstallationPackSentDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .MachineControlSystemIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .MachineControlSystemIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .MachineCustomerPriceTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .MachineCustomerPriceTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .MachineDiscountPercentTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .MachineDiscountPercentTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .MachineModelIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .MachineModelIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .MachineRangeIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .MachineRangeIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .MachineSupplierPriceTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .MachineSupplierPriceTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .MazakPOTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .MazakPOTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .SaleTypeIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .SaleTypeIDComboBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .SerialNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .SerialNoTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .SpecificationDetailsTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .SpecificationDetailsTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					' The supplier selector and its button are locked for Confirmed orders only,
					' not for Installed ones.
					If _currentState.OrderStatusID_Confirmed Then .SupplierIDSelector.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .SupplierIDSelector_Button.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .WarrantyEndDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .WarrantyEndDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .WarrantyPeriodTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .WarrantyPeriodTextBox.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Confirmed Then .WarrantyStartDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					If _currentState.OrderStatusID_Installed Then .WarrantyStartDateDatePicker.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
					' A new order cannot use the Machine or SalesOrderLine tabs. If one of them is
					' selected, the screen moves to the default tab.
					If _currentState.Add Then .MachineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.Add AndAlso .Tabs.SelectedTab = .MachineTab.Name Then .Tabs.SelectDefaultTab()
					If _currentState.Add AndAlso .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.Add Then .SalesOrderLineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.Add AndAlso .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .Tabs.SelectDefaultTab()
					' A Cancelled order disables both the Machine and SalesOrderLine tabs in the
					' same way.
					If _currentState.OrderStatusID_Cancelled Then .MachineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Cancelled AndAlso .Tabs.SelectedTab = .MachineTab.Name Then .Tabs.SelectDefaultTab()
					If _currentState.OrderStatusID_Cancelled AndAlso .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Cancelled Then .SalesOrderLineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Cancelled AndAlso .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .Tabs.SelectDefaultTab()
					' The order type decides the tabs: ancillary and spare part orders lose the
					' Machine tab, and machine orders lose the SalesOrderLine tab.
					If _currentState.OrderTypeID_AncillaryEquipment Then .MachineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderTypeID_AncillaryEquipment AndAlso .Tabs.SelectedTab = .MachineTab.Name Then .Tabs.SelectDefaultTab()
					If _currentState.OrderTypeID_AncillaryEquipment AndAlso .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderTypeID_Machine Then .SalesOrderLineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderTypeID_Machine AndAlso .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .Tabs.SelectDefaultTab()
					If _currentState.OrderTypeID_SparePart Then .MachineTab.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderTypeID_SparePart AndAlso .Tabs.SelectedTab = .MachineTab.Name Then .Tabs.SelectDefaultTab()
					If _currentState.OrderTypeID_SparePart AndAlso .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					' Cancel is disabled for new, Cancelled, Confirmed and Installed orders, so it
					' is available only for saved orders in other statuses.
					If _currentState.Add Then .AddSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.Add Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Cancelled Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Confirmed Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Installed Then .CancelSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					' Confirm is not disabled by the Confirmed status, so a Confirmed order keeps
					' the button for reopening through ConfirmSalesOrder. It is disabled for new
					' orders, missing lines or machine, Cancelled, Installed, and
					' OrderStatusIsOpenOrRequest.
					If _currentState.Add Then .ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.NoLineItem Then .ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.NoMachineID Then .ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Cancelled Then .ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Installed Then .ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusIsOpenOrRequest Then .ConfirmSalesOrderButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					' Requisition and quotation follow the same rules: they need a saved order
					' with a line or machine, a status other than Cancelled or Confirmed, and
					' neither the ancillary nor the machine order type.
					If _currentState.Add Then .IssueRequisitionButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.NoLineItem Then .IssueRequisitionButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.NoMachineID Then .IssueRequisitionButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Cancelled Then .IssueRequisitionButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Confirmed Then .IssueRequisitionButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderTypeID_AncillaryEquipment Then .IssueRequisitionButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderTypeID_Machine Then .IssueRequisitionButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.Add Then .IssueQuotationButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.NoLineItem Then .IssueQuotationButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.NoMachineID Then .IssueQuotationButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Cancelled Then .IssueQuotationButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Confirmed Then .IssueQuotationButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderTypeID_AncillaryEquipment Then .IssueQuotationButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderTypeID_Machine Then .IssueQuotationButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					' Supplier editing is disabled for Confirmed and Installed orders.
					If _currentState.OrderStatusID_Confirmed Then .Machine_EditSupplierButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Installed Then .Machine_EditSupplierButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					' Lines cannot be added to Confirmed or Installed orders.
					If _currentState.OrderStatusID_Confirmed Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					If _currentState.OrderStatusID_Installed Then .SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.StatePermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
					' Each control is applied once, after all its rules have run, so only the
					' combined final permission reaches the control.
					.ActualDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType()
					.ActualExchangeReturnDateDatePicker.ControlPermissions.ApplyPermissionType()
					.CustomerOrderNoTextBox.ControlPermissions.ApplyPermissionType()
					.DeliveryTotalTextBox.ControlPermissions.ApplyPermissionType()
					.InvoicingInstructionsTextBox.ControlPermissions.ApplyPermissionType()
					.IsServiceExchangeCheckBox.ControlPermissions.ApplyPermissionType()
					.OrderDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
					.OrderNoTextBox.ControlPermissions.ApplyPermissionType()
					.ScheduledDeliveryDateDatePicker.ControlPermissions.ApplyPermissionType()
					.ScheduledExchangeReturnDateDatePicker.ControlPermissions.ApplyPermissionType()
					.SpecialInstructionsTextBox.ControlPermissions.ApplyPermissionType()
					.RequestedByContactIDComboBox.ControlPermissions.ApplyPermissionType()
					.DefaultEngineerUIDComboBox.ControlPermissions.ApplyPermissionType()
					.DeliveryOptionIDComboBox.ControlPermissions.ApplyPermissionType()
					.InstallationPackTextBox.ControlPermissions.ApplyPermissionType()
					.InstallationPackSentDateDatePicker.ControlPermissions.ApplyPermissionType()
					.MachineControlSystemIDComboBox.ControlPermissions.ApplyPermissionType()
					.MachineCustomerPriceTextBox.ControlPermissions.ApplyPermissionType()
					.MachineDiscountPercentTextBox.ControlPermissions.ApplyPermissionType()
					.MachineRangeIDComboBox.ControlPermissions.ApplyPermissionType()
					.MachineSupplierPriceTextBox.ControlPermissions.ApplyPermissionType()
					.MazakPOTextBox.ControlPermissions.ApplyPermissionType()
					.SerialNoTextBox.ControlPermissions.ApplyPermissionType()
					.SpecificationDetailsTextBox.ControlPermissions.ApplyPermissionType()
					.SupplierIDSelector.ControlPermissions.ApplyPermissionType()
					.SupplierIDSelector_Button.ControlPermissions.ApplyPermissionType()
					.WarrantyEndDateDatePicker.ControlPermissions.ApplyPermissionType()
					.WarrantyPeriodTextBox.ControlPermissions.ApplyPermissionType()
					.WarrantyStartDateDatePicker.ControlPermissions.ApplyPermissionType()
					.MachineModelIDComboBox.ControlPermissions.ApplyPermissionType()
					.SaleTypeIDComboBox.ControlPermissions.ApplyPermissionType()
					.AddSalesOrderButton.ControlPermissions.ApplyPermissionType()
					.CancelSalesOrderButton.ControlPermissions.ApplyPermissionType()
					.ConfirmSalesOrderButton.ControlPermissions.ApplyPermissionType()
					.IssueRequisitionButton.ControlPermissions.ApplyPermissionType()
					.IssueQuotationButton.ControlPermissions.ApplyPermissionType()
					.Machine_EditSupplierButton.ControlPermissions.ApplyPermissionType()
					.SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.ApplyPermissionType()
					' The tabs are applied after the controls.
					.MainTab.ControlPermissions.ApplyPermissionType()
					.MachineTab.ControlPermissions.ApplyPermissionType()
					.SalesOrderLineTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .MachineTab.Name Then .MachineTab.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .MachineTab.Name Then .MachineSaveButton.ControlPermissions.ApplyPermissionType()
					If .Tabs.SelectedTab = .SalesOrderLineTab.Name Then .SalesOrderLineTab.ControlPermissions.ApplyPermissionType()

				End With

			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(CInt(ex.ErrorType), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(19, , ex)
			Finally
				If (_cfg.IsAbortAndClose() = True) Then MainForm.ScreenCriticalError(_cfg)
			End Try

		End Sub


		''' <summary>
		''' Saves the Main tab in this order: permission check, pre-save validation, save, totals
		''' recalculation, screen reload.
		''' </summary>
		Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			Dim ALLIsSuccess As Boolean = True
			Dim ALLIsRefreshScreen As Boolean = True
			Dim EnablePostSave As Boolean = False

			With _cfg.Fields

				' Returns silently when Save is not enabled, which guards calls that do not come
				' from a click, such as Alt+S or code.
				If (.MainSaveButton.ControlPermissions.CurrentPermissionType() <> PermissionType.Enabled) Then Return

				'Pre-save validation - if it's not valid do not continue
				If (_cfg.DataBinder.Main_PreSave() = False) Then Return

				' A failed save skips the post-save step and the reload, so the user's edits stay
				' on screen.
				ALLIsSuccess = _cfg.DataBinder.Main_Save()

				'Post-save logic only runs after a successful save
				If (ALLIsSuccess = True) Then EnablePostSave = True

				' The return value of Main_PostSave is not checked. A totals failure shows its
				' message but does not stop the reload.
				If (EnablePostSave = True) Then _cfg.BusinessLogic.Main_PostSave()

				' ALLIsRefreshScreen is always True here, so every successful save reloads the
				' screen.
				If (ALLIsSuccess = True) And (ALLIsRefreshScreen = True) Then _cfg.Refresh()

			End With

		End Sub

		''' <summary>
		''' Same steps as MainSaveButton_Click, using the Machine pre-save, save and post-save
		''' methods.
		''' </summary>
		Public Sub MachineSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			Dim ALLIsSuccess As Boolean = True
			Dim ALLIsRefreshScreen As Boolean = True
			Dim EnablePostSave As Boolean = False

			With _cfg.Fields

				If (.MachineSaveButton.ControlPermissions.CurrentPermissionType() <> PermissionType.Enabled) Then Return

				'Pre-save validation - if it's not valid do not continue
				If (_cfg.DataBinder.Machine_PreSave() = False) Then Return

				ALLIsSuccess = _cfg.DataBinder.Machine_Save()

				'Post-save logic only runs after a successful save
				If (ALLIsSuccess = True) Then EnablePostSave = True

				If (EnablePostSave = True) Then _cfg.BusinessLogic.Machine_PostSave()

				If (ALLIsSuccess = True) And (ALLIsRefreshScreen = True) Then _cfg.Refresh()

			End With

		End Sub


		''' <summary>
		''' A new order that was never saved is closed. A saved order is reloaded, which drops the
		''' unsaved edits.
		''' </summary>
		Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

			With _cfg.Fields

				'Close the screen if this is a new record that was never saved
				If (.SalesOrderID Is Nothing) Then
					' The dirty flag is cleared and the Main permissions recalculated before
					' closing, so a dirty to clean change releases the modal lock and the menus.
					_cfg.DataBinder.IsDirty = False
					Main_RefreshControlPermissions(UserInteractionType.Both)
					App.MainForm.CloseScreen(_cfg)
				Else

					'Existing record - just refresh
					_cfg.Refresh()

				End If

			End With

		End Sub

		''' <summary>
		''' Colours the order status box from TrafficLightID. It resets to the default colours
		''' first, so a refresh without a TrafficLightID does not keep the previous colours.
		''' </summary>
		Friend Sub ApplyTrafficLight()
			With _cfg.Fields

				'Set the foreground and background colors for the TrafficLight fields
				.OrderStatusNameTextBox.ForeColor = Color.Empty
				' The default background comes from the helper with the fixed argument 12.
				.OrderStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(12)

				If (.TrafficLightID IsNot Nothing) Then
					.OrderStatusNameTextBox.ForeColor = TrafficLightHelper.TrafficLightFGColour(CInt(.TrafficLightID))
					.OrderStatusNameTextBox.ReadOnlyBackColor = TrafficLightHelper.TrafficLightBGColour(CInt(.TrafficLightID))
				End If

				' The permission is applied again after both colours are set.
				.OrderStatusNameTextBox.ControlPermissions.ApplyPermissionType()

			End With
		End Sub

		''' <summary>
		''' Shows the line count on the SalesOrderLine tab for saved orders; a new order shows just
		''' "Items". For example, a cached SALESORDERLINECOUNT of 3 gives "Items (3)".
		''' </summary>
		Friend Sub ApplyTabCount()

			With _cfg.Fields

				If (.SalesOrderID IsNot Nothing) Then
					.Tabs.SetCaption("SalesOrderLine", "Items (" & SCREENDATA.CacheItem.GetSingleValue(Of System.Nullable(Of Integer))(Global.MIRELIA.Common.DAL.Silos.SalesOrder.Fields.SALESORDERLINECOUNT, True) & ")")
				Else
					.Tabs.SetCaption("SalesOrderLine", "Items")
				End If

			End With

		End Sub

		''' <summary>
		''' Asks for confirmation, cancels the order, recalculates totals and reloads. It returns
		''' False when the user says No or when any step failed.
		''' </summary>
		Friend Function CancelSalesOrder() As Boolean

			Dim AllIsSuccess As Boolean = True
			Dim msg As String = "Are you sure you want to cancel this Order?"
			' Answering No returns False before any data layer call and without a refresh.
			If Not String.IsNullOrEmpty(msg) AndAlso (MessageBoxHelper.ShowYesNo(msg, False) = DialogResult.No) Then Return False

			With _cfg.Fields

				Dim ProcResult As ProcResult

				'Cancel the order
				ProcResult = APSV.DataLayer.SalesOrder_Cancel.Execute(.SalesOrderID)
				If (ProcResult.Success = False) Then
					AllIsSuccess = False
					' Only failures that are not validation failures are logged; every failure
					' shows the user its error message.
					If (ProcResult.IsNotValidation = True) Then MainForm.LogScreenProcResultError(ProcResult)
					MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
				End If

				'Re Calc Totals
				ProcResult = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
				' Totals are recalculated even when the cancel procedure failed, and the reload
				' below always runs.
				If (ProcResult.Success = False) Then
					AllIsSuccess = False
					If (ProcResult.IsNotValidation = True) Then MainForm.LogScreenProcResultError(ProcResult)
					MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
				End If

				'Refresh the Screen Anyway
				_cfg.Refresh()

				Return AllIsSuccess

			End With
		End Function

		''' <summary>
		''' Confirms an order that is not confirmed, or reopens one that is, then recalculates
		''' totals and reloads. The same button does both.
		''' </summary>
		Friend Function ConfirmSalesOrder() As Boolean

			Dim AllIsSuccess As Boolean = True
			' The prompt reads "unconfirm" when IsConfirmed is True. For example, a Confirmed
			' order asks "Are you sure you want to unconfirm this Order?".
			Dim msg As String = String.Format("Are you sure you want to {0}confirm this Order?", If(_cfg.Fields.IsConfirmed, "un", ""))
			If Not String.IsNullOrEmpty(msg) AndAlso (MessageBoxHelper.ShowYesNo(msg, False) = DialogResult.No) Then Return False

			With _cfg.Fields

				Dim ProcResult As ProcResult

				'Step 1 Order is to be confirmed and was not
				'Step 2 Order is to be unconfirmed and was

				If (.IsNotConfirmed = True) Then
					' Runs only when IsNotConfirmed is True.
					ProcResult = APSV.DataLayer.SalesOrder_Confirm.Execute(.SalesOrderID)
					If (ProcResult.Success = False) Then
						AllIsSuccess = False
						If (ProcResult.IsNotValidation = True) Then MainForm.LogScreenProcResultError(ProcResult)
						MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
					End If
				End If

				If (.IsConfirmed = True) Then
					' Reopen runs only when IsConfirmed is True. ConfirmSalesOrderButton_Click
					' stops the call when both flags are True.
					ProcResult = APSV.DataLayer.SalesOrder_ReOpen.Execute(.SalesOrderID)
					If (ProcResult.Success = False) Then
						AllIsSuccess = False
						If (ProcResult.IsNotValidation = True) Then MainForm.LogScreenProcResultError(ProcResult)
						MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
					End If
				End If

				'Re Calc Totals
				ProcResult = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
				' Totals are recalculated whichever branch ran, and a failure here also makes the
				' result False.
				If (ProcResult.Success = False) Then
					AllIsSuccess = False
					If (ProcResult.IsNotValidation = True) Then MainForm.LogScreenProcResultError(ProcResult)
					MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
				End If

				'Refresh the Screen Anyway
				_cfg.Refresh()

				Return AllIsSuccess

			End With
		End Function

		''' <summary>
		''' Runs the quotation procedure, then sends the quotation email through the custom method,
		''' and reloads the screen either way.
		''' </summary>
		Friend Function IssueQuotation() As Boolean


			With _cfg.Fields

				Dim ProcResult As ProcResult
				Dim CustomMethodResult As ICustomMethodResult
				Dim AllIsSuccess As Boolean = True

				'Pre Proc
				ProcResult = APSV.DataLayer.SalesOrder_Quotation.Execute(.SalesOrderID)
				' A failed procedure shows its error, reloads and returns False, so no email is
				' sent for that attempt.
				If (ProcResult.Success = False) Then
					AllIsSuccess = False
					If (ProcResult.IsNotValidation = True) Then MainForm.LogScreenProcResultError(ProcResult)
					MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
					_cfg.Refresh()
					Return False
				End If


				' The email custom method gets Nothing for both arguments. A failure is shown only
				' when the result carries a message.
				CustomMethodResult = _cfg.CustomMethods.SendEmail_Quotation(Nothing, Nothing)
				If (CustomMethodResult.Success = False) Then
					AllIsSuccess = False
					If (CustomMethodResult.HasMessage) Then MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage)
				End If

				'Post Proc Refresh
				_cfg.Refresh()

				Return AllIsSuccess

			End With

		End Function

		''' <summary>
		''' Same steps as IssueQuotation, using the requisition procedure and the requisition email
		''' method.
		''' </summary>
		Friend Function IssueRequisition() As Boolean


			With _cfg.Fields

				Dim ProcResult As ProcResult
				Dim CustomMethodResult As ICustomMethodResult
				Dim AllIsSuccess As Boolean = True

				'Pre Proc
				ProcResult = APSV.DataLayer.SalesOrder_Requisition.Execute(.SalesOrderID)
				If (ProcResult.Success = False) Then
					AllIsSuccess = False
					If (ProcResult.IsNotValidation = True) Then MainForm.LogScreenProcResultError(ProcResult)
					MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
					_cfg.Refresh()
					Return False
				End If


				CustomMethodResult = _cfg.CustomMethods.SendEmail_Requisition(Nothing, Nothing)
				If (CustomMethodResult.Success = False) Then
					AllIsSuccess = False
					If (CustomMethodResult.HasMessage) Then MessageBoxHelper.ShowOK(CustomMethodResult.UserMessage)
				End If

				'Post Proc Refresh
				_cfg.Refresh()

				Return AllIsSuccess

			End With

		End Function

		''' <summary>
		''' Recalculates the order totals after a successful Machine save. It returns False without
		''' calling the data layer when SalesOrderID is still Nothing.
		''' </summary>
		Friend Function Machine_PostSave() As Boolean
			Dim ProcResult As ProcResult

			With _cfg.Fields

				' The guard shows a message instead of passing a missing ID to the totals
				' procedure.
				If (.SalesOrderID Is Nothing) Then
					MessageBoxHelper.ShowOK("Post Save Field SalesOrderID is NULL")
					Return False
				End If

				Dim AllIsSuccess As Boolean = True

				'Recalc totals after a Save has succeeded.
				ProcResult = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
				If (ProcResult.Success = False) Then
					AllIsSuccess = False
					If (ProcResult.IsNotValidation = True) Then MainForm.LogScreenProcResultError(ProcResult)
					MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
				End If

				Return AllIsSuccess

			End With

		End Function

		''' <summary>
		''' Main tab version of Machine_PostSave with the same ID guard and totals recalculation.
		''' MainSaveButton_Click does not check its result.
		''' </summary>
		Friend Function Main_PostSave() As Boolean
			Dim ProcResult As ProcResult

			With _cfg.Fields

				If (.SalesOrderID Is Nothing) Then
					MessageBoxHelper.ShowOK("Post Save Field SalesOrderID is NULL")
					Return False
				End If

				Dim AllIsSuccess As Boolean = True

				'Recalc totals after a Save has succeeded.
				ProcResult = APSV.DataLayer.SalesOrder_CalcTotals.Execute(.SalesOrderID)
				If (ProcResult.Success = False) Then
					AllIsSuccess = False
					If (ProcResult.IsNotValidation = True) Then MainForm.LogScreenProcResultError(ProcResult)
					MessageBoxHelper.ShowOK(ProcResult.UserErrorMessage())
				End If

				Return AllIsSuccess

			End With

		End Function

	End Class

End Namespace
