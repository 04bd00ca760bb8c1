Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common
Imports MIRELIA.Common.Constants
Imports MIRELIA.Common.Structures
Imports MIRELIA.Main.Screens.Supplier.Selector

Namespace Supplier.Selector

	''' <summary>
	''' Event handlers for the supplier picker. Each path that ends the dialog sets
	''' DialogForm.DialogResult, with OK for a choice or a clear and Cancel otherwise.
	''' </summary>
	Public Class BusinessLogic

		Private ReadOnly _cfg As Configuration

		Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		Public Sub SearchTextBox_Validated(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					' Validated and the Enter key both call this method. The HasTextChanged check,
					' together with ResetPrevText, stops the same text from being searched twice.
					If .SearchTextBox.HasTextChanged Then
						' Dropping SupplierID makes the refresh search by text alone and skips the
						' first-load preselection in Refresh_Grid.
						.SupplierID = Nothing
						_cfg.DataBinder.Refresh_Grid()
						.SearchTextBox.ResetPrevText()
					End If
				End With
			Catch upEx As ScreenDataException
				_cfg.SetAbortAndClose(upEx.ErrorType,
									  upEx.Message,
									  Nothing,
									  upEx.ParameterText,
									  upEx.UserErrorMessage
									  )
			Catch ex As Exception
				_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException,
									  Nothing,
									  ex
									  )
			Finally
				' Either catch block sets the abort flag. The critical-error report then runs
				' once, here.
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, , , "SearchTextBox_Validated")
				End If
			End Try
		End Sub

		Public Sub Grid_ButtonClick(
		 sender As Object,
		 buttonName As String,
		 row As GridRow
		)
			Try
				With _cfg.Fields
					Select Case buttonName
						' Only the Select column acts; any other button name is ignored.
						Case Fields.Grid_Columns.SelectButton.Name
							' SupplierID and SupplierName are filled before DialogResult is set, so
							' the values are in place when the dialog returns.
							.SupplierID = row.Value(Fields.Grid_Columns.SupplierID)
							.SupplierName = row.Value(Fields.Grid_Columns.SupplierName)
							_cfg.DialogForm.DialogResult = DialogResult.OK
					End Select
				End With

			Catch upEx As ScreenDataException
				_cfg.SetAbortAndClose(upEx.ErrorType,
									  upEx.Message,
									  Nothing,
									  upEx.ParameterText,
									  upEx.UserErrorMessage
									  )
			Catch ex As Exception
				_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException,
									  Nothing,
									  ex
									  )
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg, , , "Grid_ButtonClick")
				End If
			End Try
		End Sub

		Public Sub ClearButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' Clear also returns OK, but with both values Nothing, so a caller tells Clear
				' from Cancel by the values and not by the result.
				.SupplierID = Nothing
				.SupplierName = Nothing
				_cfg.DialogForm.DialogResult = DialogResult.OK
			End With
		End Sub

		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			_cfg.DialogForm.DialogResult = DialogResult.OK
		End Sub

		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			_cfg.DialogForm.DialogResult = DialogResult.Cancel
		End Sub

		Friend Sub Grid_RowDoubleClick(ByVal sender As Object, ByVal row As CloudStreet.WinForms.Controls.Grids.GridRow)
			With _cfg.Fields
				' AndAlso binds tighter than OrElse, so this reads as Enabled, or else ReadOnly
				' with neither data action nor modal. Fields creates SelectButton as Enabled.
				If Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled OrElse
					Fields.Grid_Columns.SelectButton.ControlPermissions.CurrentPermissionType = PermissionType.ReadOnly AndAlso
					Not Fields.Grid_Columns.SelectButton.IsDataAction AndAlso
					Not Fields.Grid_Columns.SelectButton.ControlPermissions.IsModal Then
					' This literal must equal the name given to SelectButton in Fields, or the
					' Select Case above ignores the call.
					Grid_ButtonClick(sender, "GRID_SELECTBUTTON", row)
				End If
			End With
		End Sub

		''' <summary>
		''' F4 highlights Clear and F11 highlights Cancel; all other keys are ignored.
		''' </summary>
		Public Sub KeyDown(e As KeyEventArgs)
			With _cfg
				If e.KeyCode = Keys.F4 Then
					_cfg.Fields.MainClearButton.Highlight()
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
				End If
			End With
		End Sub
	End Class
End Namespace
