' Drives the Transfer Machine dialog: keyboard shortcuts, picking the target client, Save and
' Cancel permissions, and the save sequence. Events wired by Controller and calls from
' Configuration arrive here, and the handlers work on the shared Fields and DataBinder.IsDirty
' through the Configuration. Picking a client marks the screen dirty and recomputes permissions.
' Save then runs DataBinder validation, a user confirmation and DataBinder.Main_Save, in that
' order. Most handlers pass exceptions to SetAbortAndClose and end in ScreenCriticalError when the
' abort flag is set.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants

Namespace Machine.Editor
Public Class BusinessLogic

#Region "Private State"

	Private ReadOnly _cfg As Configuration

	' For optionally calculating state at the start of the method so the current state does not change during the method
	Private _currentState As State

	Friend ReadOnly Property CurrentState As State
		Get
			Return _currentState
		End Get
	End Property

#End Region

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

#Region "Key Handling"

	''' <summary>
	''' Keys are tested in a fixed order and each recognised key ends the method. F7 and F8 move
	''' focus backward and forward through tab stops. F12 and F11 only highlight Save and Cancel,
	''' while Alt+S and Alt+C run their click handlers.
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
			' The flag is read rather than a local, so an abort recorded anywhere during this call
			' also ends in ScreenCriticalError.
			If _cfg.IsAbortAndClose Then
				MainForm.ScreenCriticalError(_cfg)
			End If
		End Try

	End Sub

#End Region

#Region "Control Event Procs"

	Public Sub ToClientIDSelectorButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields

			' Any result other than Cancel copies the chosen ID and name into the fields, with the
			' global IsSuppressEvents flag raised around the assignment.
			Dim result = MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters With {.ClientID = Nothing})

			If result.Result <> DialogResult.Cancel Then

				Dim OldToClientID As Integer? = .ToClientID
				Settings.WFSV.IsSuppressEvents = True
				.ToClientID = CType(result.Fields, Screens.Client.Selector.Fields).ClientID
				.ToClientIDSelector.Value = CType(result.Fields, Screens.Client.Selector.Fields).ClientName
				Settings.WFSV.IsSuppressEvents = False

				' A nullable <> yields Nothing when either side is Nothing, and If treats that as
				' False, so the two extra tests catch a change to or from no client. For example,
				' Nothing to 42 fails the first test but passes the second.
				If OldToClientID <> .ToClientID OrElse (Not OldToClientID.HasValue AndAlso .ToClientID.HasValue) OrElse (OldToClientID.HasValue AndAlso Not .ToClientID.HasValue) Then
					_cfg.BusinessLogic.ToClientIDSelector_TextChanged(sender, e)
				End If

			End If
		End With
	End Sub

	''' <summary>
	''' Any change marks the screen dirty and recomputes permissions; the new value is not checked
	''' here.
	''' </summary>
	Public Sub ToClientIDSelector_TextChanged(sender As Object, e As EventArgs)
		Try
			With _cfg.Fields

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
			' Save is Enabled only when there are unsaved edits and Main_IsValid passes; for
			' example, dirty with no ToClientID leaves it Disabled.
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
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
				' Save is enabled (Enabled) only when there are unsaved changes and a target client
				' is chosen. Otherwise it is held at Disabled.
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
			End If

			' Cancel is always Enabled; only its caption changes, reset while the screen is clean
			' and "&Cancel" once there are edits.
			If Not isDirty Then
				.MainCancelButton.ResetCaption()
			Else
				.MainCancelButton.Caption = "&Cancel"
			End If
			.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled

		End With
	End Sub

#End Region

#Region "Validation"

	''' <summary>
	''' The only rule is that a target client has been chosen.
	''' </summary>
	Public Function Main_IsValid() As Boolean
		With _cfg.Fields
			If Not .ToClientID.HasValue Then Return False
		End With
		Main_IsValid = True
	End Function

#End Region

#Region "Current State"

	''' <summary>
	''' Add and Edit are always opposites, chosen by whether MachineID has a value.
	''' </summary>
	Protected Function GetState() As State
		With _cfg.Fields
			Return New State(
				Add:=Not .MachineID.HasValue,
				Edit:=.MachineID.HasValue
			)
		End With
	End Function

	''' <summary>
	''' Configuration.Refresh calls this after Main_RefreshControlPermissions, then the Save
	''' button's permissions are reset and reapplied.
	''' </summary>
	Public Sub RefreshState()
		Try
			With _cfg.Fields
				_currentState = GetState()
				With .MainSaveButton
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
	''' The method exits silently unless Save is Enabled, DataBinder.Main_PreSave passes and the
	''' user confirms in PreSave. The Enabled check covers both the click and the Alt+S path.
	''' </summary>
	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

		Dim PreSaveOK As Boolean = True
		Dim SaveOK As Boolean = True
		Dim ProcCompletedSuccessfully As Boolean = False

		With _cfg.Fields
			If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Exit Sub
			If Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
			If Not _cfg.BusinessLogic.PreSave() Then Exit Sub

			SaveOK = _cfg.DataBinder.Main_Save()
			If SaveOK Then ProcCompletedSuccessfully = True

			' With the defaults (IsCloseOnSave True, IsResetOnSave False), a successful save
			' closes the dialog with OK. Otherwise, unless resetting, the screen reinitialises
			' around the MachineID returned by the save.
			If SaveOK And PreSaveOK Then
				If _cfg.IsCloseOnSave Then

					CType(_cfg.DialogForm, Form).DialogResult = DialogResult.OK

				ElseIf Not _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False
					_cfg.SpawnParameters.MachineID = .MachineID

					_cfg.Refresh()
				End If
			End If
			If SaveOK And PreSaveOK Then
				' A reset reinitialises from the unchanged SpawnParameters, so RefreshControls
				' clears the fields and reloads the spawned machine.
				If _cfg.IsResetOnSave Then
					_cfg.IsInitialised = False

					_cfg.Refresh()
				End If
			End If

		End With

	End Sub

	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			CType(_cfg.DialogForm, Form).DialogResult = DialogResult.Cancel
		End With
	End Sub

#End Region

#Region "Presave"

	''' <summary>
	''' A No answer stops the save before anything is written; the message names the machine and the
	''' chosen client.
	''' </summary>
	Friend Function PreSave() As Boolean
		With _cfg.Fields

			Dim msg As String = $"The Service History of Machine '{ .MachineFullName}' will be transferred to Client '{ .ToClientIDSelector.Value}'. Are you sure you want to continue?"

			If Not String.IsNullOrEmpty(msg) AndAlso MessageBoxHelper.ShowYesNo(msg) = DialogResult.No Then
				Return False
			End If

			Return True

		End With
	End Function

#End Region

End Class
End Namespace
