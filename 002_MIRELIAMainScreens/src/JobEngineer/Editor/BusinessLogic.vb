' Handles the keyboard shortcuts, the engineer choice, and the saving and cancelling of the Add
' Engineer dialog. Choosing an engineer marks the DataBinder dirty and recalculates button states
' through Main_RefreshControlPermissions. That method enables Save only when there are changes and
' Main_IsValid finds an engineer selected. MainSaveButton_Click relies on the DataBinder's
' Main_PreSave and Main_Save. After a successful save it either sets the dialog result to OK or
' reloads the screen by clearing IsInitialised and calling Refresh, depending on the
' configuration's close and reset flags.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants

Namespace JobEngineer.Editor
''' <summary>
''' Logic for the Add Engineer dialog. Each handler with a Try sends failures to
''' SetAbortAndClose, and its Finally passes the screen to ScreenCriticalError once that flag is
''' set.
''' </summary>
Public Class BusinessLogic

#Region "Private State"

	Private ReadOnly _cfg As Configuration

#End Region

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

#Region "Key Handling"

	''' <summary>
	''' Each key it recognises exits as soon as it is handled. F7 and F8 move focus from the active
	''' control and differ only in the flag they pass. F11 and F12 highlight Cancel and Save.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)
		Try

			With _cfg

				If e.KeyCode = Keys.F7 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
					Exit Sub
				End If

				If e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
					Exit Sub
				End If

				' Interaction with buttons using keyboard.

				If e.KeyCode = Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight()
					Exit Sub
				End If

				' Alt+S runs the save handler only while the save button has Enabled permission. The
				' key is consumed either way.
				If e.Alt And e.KeyCode = Keys.S Then
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						.Fields.MainSaveButton.Select()
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
					Exit Sub
				End If

				' Like Alt+S, Alt+C runs the cancel handler only while Cancel is Enabled, and the
				' key is consumed either way.
				If e.Alt And e.KeyCode = Keys.C Then
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
					Exit Sub
				End If

			End With

		Catch ex As Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
		Finally
			' The Finally also runs on the early Exit Sub paths, but it escalates only when one of
			' the catches has set the abort flag.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

#End Region

#Region "Control Event Procs"

	Public Sub EngineerUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields

				' Any change of selection marks the dialog dirty, even one back to the first
				' value; nothing here clears the flag.
				_cfg.DataBinder.IsDirty = True
				Main_RefreshControlPermissions(UserInteractionType.None)

			End With
		Catch ex As Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region

#Region "Other Event Procs"

	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
		With _cfg.Fields
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
			' A Static local keeps its value between calls on this instance and starts as False.
			Static m_OldIsDirty As Boolean
			Dim DefaultCancelText As Security.PermissionType
			Dim DefaultClosePermissions As Security.PermissionType
			Dim isValid As Boolean = True

			If Not Main_IsValid() Then isValid = False

			If isDirty <> m_OldIsDirty Then
				m_OldIsDirty = isDirty
				If isDirty Then
					DefaultCancelText = Security.PermissionType.ReadOnly
					DefaultClosePermissions = Security.PermissionType.Disabled
				Else
					DefaultCancelText = Security.PermissionType.Enabled
					DefaultClosePermissions = Security.PermissionType.Enabled
				End If
			End If

			'Permission for Save button and Cancel Button
			If isDirty AndAlso isValid Then
				' Save is enabled only when there are unsaved changes and an engineer is chosen.
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
			Else
				' Save is disabled when the dialog is clean or when no engineer is selected.
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
			End If

			' While clean, Cancel gets its default caption back; once something changes, it reads
			' "&Cancel". For example, selecting an engineer makes the dialog dirty and valid, so
			' Save turns Enabled and the caption changes.
			If Not isDirty Then
				.MainCancelButton.ResetCaption()
			Else
				.MainCancelButton.Caption = "&Cancel"
			End If
			' Cancel stays Enabled whatever the dirty state, so the dialog can always be left.
			.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled

		End With
	End Sub

#End Region

#Region "Validation"

	''' <summary>
	''' The only rule is that an engineer must be selected.
	''' </summary>
	Public Function Main_IsValid() As Boolean
		With _cfg.Fields
			If .EngineerUIDComboBox.SelectedValue Is Nothing Then Return False
		End With
		' Assigning to the function name sets the return value; reaching this line means an
		' engineer value is selected.
		Main_IsValid = True
	End Function

#End Region

#Region "Current State"

	Public Sub RefreshState()
		Try
			With _cfg.Fields
				With .MainSaveButton
					' Only the Save button is reset, and its permission is applied again right
					' after the reset.
					.ControlPermissions.ResetState()
					.ControlPermissions.ApplyPermissionType()
				End With
			End With
		Catch ex As Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
		Finally
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try
	End Sub

#End Region

#Region "Creation and Deletion proc"

	''' <summary>
	''' Steps run in order: permission gate, DataBinder validation, then the save. Any refusal exits
	''' before anything is saved.
	''' </summary>
	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

		Dim PreSaveOK As Boolean = True
		Dim SaveOK As Boolean = True
		Dim ProcCompletedSuccessfully As Boolean = False

		With _cfg.Fields
			If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Exit Sub
			If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub

			SaveOK = _cfg.DataBinder.Main_Save()
			If SaveOK Then ProcCompletedSuccessfully = True

			' When not closing, exactly one of the two blocks reloads the screen: this one when
			' IsResetOnSave is off, the next one when it is on. If IsCloseOnSave and IsResetOnSave
			' are both set, the result is set to OK and the screen is still reset.
			If SaveOK And PreSaveOK Then
				If _cfg.IsCloseOnSave Then

					' Setting DialogResult on a form shown with ShowDialog closes it and hands OK
					' back to the caller.
					CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK

				ElseIf Not _cfg.IsResetOnSave Then
					' Clearing IsInitialised makes RefreshControls reset the fields and reload them.
					_cfg.IsInitialised = False

					_cfg.Refresh()
				End If
			End If
			If SaveOK And PreSaveOK Then
				If _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False

					_cfg.Refresh()
				End If
			End If

		End With

	End Sub

	''' <summary>
	''' Ends the dialog with Cancel straight away, without checking IsDirty.
	''' </summary>
	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
		End With
	End Sub

#End Region


End Class
End Namespace
