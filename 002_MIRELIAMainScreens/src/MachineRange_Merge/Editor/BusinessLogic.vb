' Handles user input for the machine range merge editor dialog: keyboard shortcuts, changes to the
' target range selection, and the Save and Cancel buttons. Input handlers catch every exception,
' pass it to the shared Configuration's SetAbortAndClose, and report a critical error if that flag
' is set. Picking a new target range marks the DataBinder dirty and then recomputes the button
' permissions. Those permissions gate saving, whether it comes from the button or from Alt+S. A
' successful save then closes the dialog with OK, reloads the same record, or resets the screen,
' depending on the Configuration flags.
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Modules
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Tables


Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons

Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Reporting
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Namespace MachineRange_Merge.Editor

	Public Class BusinessLogic


		Sub New(config As Configuration)
			_cfg = config
		End Sub

		Private ReadOnly _cfg As Configuration
		''' <summary>
		''' Set only by RefreshState, from GetState, and read through CurrentState.
		''' </summary>
		Private _currentState As State

		Friend ReadOnly Property CurrentState As State
			Get
				Return _currentState
			End Get
		End Property

		''' <summary>
		''' F7 and F8 move focus backward and forward, and F12 and F11 only highlight the buttons.
		''' Alt+S and Alt+C run the action, and only when that button's current permission is
		''' Enabled.
		''' </summary>
		Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = System.Windows.Forms.Keys.F7 Then
						' The False argument steps to the previous control. F8 below passes True
						' to step forward.
						.SelectNextControl(_cfg.Screen.ActiveControl, False)

					ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
						.SelectNextControl(_cfg.Screen.ActiveControl, True)

					ElseIf e.KeyCode = System.Windows.Forms.Keys.F12 Then
						_cfg.Fields.MainSaveButton.Highlight()

					ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.S Then
						If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.MainSaveButton.Select()
							' This calls the same handler as a button click, passing Nothing for
							' sender and e. The handler does not read them.
							.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
						End If

					ElseIf e.KeyCode = System.Windows.Forms.Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()

					ElseIf e.Alt And e.KeyCode = System.Windows.Forms.Keys.C Then
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If

				End With

			Catch edex As ScreenDataException
				' A ScreenDataException keeps its own error type and user message; any other
				' exception is reported as ScreenUnhandledException. Either way the Finally block
				' closes the screen.
				_cfg.SetAbortAndClose(edex.ErrorType, edex.Message, Nothing, edex.ParameterText, edex.UserErrorMessage, Nothing)

			Catch ex As Exception
				_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try

		End Sub


		''' <summary>
		''' Any change of the selected target range counts as an edit, even if the user picks the
		''' original value again.
		''' </summary>
		Public Sub NewMachineRangeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
			Try
				With _cfg.Fields
					'This is so the save button can be enabled
					_cfg.DataBinder.IsDirty = True

					Main_RefreshControlPermissions(UserInteractionType.Entry)

				End With

			Catch edex As ScreenDataException
				_cfg.SetAbortAndClose(edex.ErrorType, edex.Message, Nothing, edex.ParameterText, edex.UserErrorMessage, Nothing)

			Catch ex As Exception
				_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try
		End Sub


		''' <summary>	Main refresh control permissions. </summary>
		Public Sub Main_RefreshControlPermissions(
				Optional userInteractionType As UserInteractionType = UserInteractionType.Both,
				Optional gridName As String = Nothing
			)

			With _cfg.Fields
				Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
				Dim isValid As Boolean = True
				' A Static local keeps its value between calls, so it records the dirty state from
				' the previous call on this instance.
				Static previousIsDirty As Boolean
				Dim permission As PermissionType
				Dim defaultPermission As PermissionType

				If Not isDirty = previousIsDirty Then
					previousIsDirty = isDirty
					If isDirty Then
						permission = PermissionType.ReadOnly
						defaultPermission = PermissionType.Disabled
					Else
						permission = PermissionType.Enabled
						defaultPermission = PermissionType.Enabled
					End If
				End If

				' isValid stays True here, so Save's modal permission is Enabled exactly when the
				' DataBinder is dirty.
				If Not isDirty OrElse Not isValid Then
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
				Else
					.MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
				End If

				If Not isDirty Then
					.MainCancelButton.ResetCaption()
				Else
					' The ampersand makes C the caption's mnemonic. When the editor becomes clean,
					' ResetCaption restores the button's own caption.
					.MainCancelButton.Caption = "&Cancel"
				End If

				' Cancel stays enabled whether or not there are changes, so the dialog can always
				' be dismissed.
				.MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
			End With

		End Sub


		Protected Function GetState() As State
			Dim f = _cfg.Fields
			' The two arguments are always opposites: the first is True when MachineRangeID has no
			' value, the second when it has one.
			Dim s As New State( _
				Not f.MachineRangeID.HasValue, _
				f.MachineRangeID.HasValue)
			Return s
		End Function


		Public Sub RefreshState()
			Try
				With _cfg.Fields
					' The state is stored before the Save button's permissions are reset and
					' reapplied, so CurrentState already holds the new value at that point.
					_currentState = GetState()
					.MainSaveButton.ControlPermissions.ResetState()
					.MainSaveButton.ControlPermissions.ApplyPermissionType()

				End With
			Catch edex As ScreenDataException
				_cfg.SetAbortAndClose(edex.ErrorType, edex.Message, Nothing, edex.ParameterText, edex.UserErrorMessage, Nothing)

			Catch ex As Exception
				_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
			End Try
		End Sub

		Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
			Dim successfullySavedData As Boolean = True
			Dim successfullyQueriedData As Boolean = True
			Dim atLeastOneSaveCompleted As Boolean = False

			With _cfg.Fields
				' Alt+S in KeyDown checks the same permission, but this repeated check also covers
				' direct calls.
				If .MainSaveButton.ControlPermissions.CurrentPermissionType <> PermissionType.Enabled Then Exit Sub

				' If Main_PreSave returns False, the handler leaves before anything is saved or
				' refreshed.
				If Not _cfg.DataBinder.Main_PreSave Then Exit Sub
				successfullySavedData = _cfg.DataBinder.Main_Save()

				If successfullySavedData Then atLeastOneSaveCompleted = True

				If successfullySavedData And successfullyQueriedData Then
					' For example, with IsCloseOnSave False and IsResetOnSave False, the screen
					' reloads the record just saved. With IsCloseOnSave True, the dialog result
					' becomes OK instead.
					If _cfg.IsCloseOnSave Then
						_cfg.DialogForm.DialogResult = DialogResult.OK

					ElseIf Not _cfg.IsResetOnSave Then
						_cfg.IsInitialised = False
						' The spawn parameters are reloaded with the current MachineRangeID so the
						' refresh reopens the same record.
						_cfg.SpawnParameters.MachineRangeID = .MachineRangeID
						_cfg.Refresh()
					End If
				End If

				' This runs separately from the block above, so when both IsCloseOnSave and
				' IsResetOnSave are True, the dialog result is set to OK and the screen is also
				' refreshed.
				If successfullySavedData And successfullyQueriedData AndAlso _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.Refresh()
				End If
			End With
		End Sub

		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				' This closes with Cancel straight away, without checking whether there are
				' unsaved changes.
				_cfg.DialogForm.DialogResult = DialogResult.Cancel

			End With
		End Sub

	End Class

End Namespace
