Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Constants

Namespace SalesOrder.Editor
''' <summary>
''' Handlers of the "Add Order" dialog, after the machine transfer editor: the client selector, the
''' order type, Save (the order type is checked by the save itself, which answers with its message)
''' and Close.
''' </summary>
Public Class BusinessLogic

	Private ReadOnly _cfg As Configuration

	Public Sub New(config As Configuration)
		_cfg = config
	End Sub

#Region "Key Handling"

	''' <summary>
	''' F7 and F8 move focus back and forward from the active control, and F12 and F11 highlight
	''' Save and Cancel. Alt+S or Alt+C runs Save or Cancel only when that button's current
	''' permission is Enabled.
	''' </summary>
	Public Sub KeyDown(e As KeyEventArgs)
		Try
			With _cfg
				If e.KeyCode = Keys.F7 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
				ElseIf e.KeyCode = Keys.F8 Then
					_cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
				ElseIf e.KeyCode = Keys.F12 Then
					_cfg.Fields.MainSaveButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.S Then
					' The test above reads as Alt held And key S, because = binds tighter than
					' And.
					If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						.Fields.MainSaveButton.Select()
						.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
					End If
				ElseIf e.KeyCode = Keys.F11 Then
					_cfg.Fields.MainCancelButton.Highlight()
				ElseIf e.Alt And e.KeyCode = Keys.C Then
					If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Enabled Then
						.Fields.MainCancelButton.Select()
						.BusinessLogic.CancelButton_Click(Nothing, Nothing)
					End If
				End If
			End With
		Catch ex As Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

#End Region

#Region "Control Event Procs"

	Public Sub ClientIDSelectorButton_Click(sender As Object, e As EventArgs)
		With _cfg.Fields
			' Opens the client selector seeded with the current ClientID; a Cancel result leaves
			' the fields untouched.
			Dim result = MainForm.OpenDialog(GetType(Screens.Client.Selector.Configuration), New Screens.Client.Selector.SpawnParameters With {.ClientID = .ClientID})

			If result.Result <> DialogResult.Cancel Then
				Dim oldClientID As Integer? = .ClientID
				' Events are suppressed while the ID and the display text are set, and the change
				' is then reported once, by the explicit call below.
				Settings.WFSV.IsSuppressEvents = True
				.ClientID = CType(result.Fields, Screens.Client.Selector.Fields).ClientID
				.ClientIDSelector.Value = CType(result.Fields, Screens.Client.Selector.Fields).ClientName
				Settings.WFSV.IsSuppressEvents = False

				' A Nullable <> yields Nothing, which is treated as False, when either side is
				' Nothing, so the two extra tests catch a value appearing or vanishing. An old
				' value of Nothing and a new value of 5 passes on the second test, while Nothing
				' and Nothing does not pass.
				If oldClientID <> .ClientID OrElse (Not oldClientID.HasValue AndAlso .ClientID.HasValue) OrElse (oldClientID.HasValue AndAlso Not .ClientID.HasValue) Then
					ClientIDSelector_TextChanged(sender, e)
				End If
			End If
		End With
	End Sub

	Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)
		EntryChanged()
	End Sub

	Public Sub OrderTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
		EntryChanged()
	End Sub

	''' <summary>
	''' Any edit marks the order dirty, which enables Save once the client is chosen.
	''' </summary>
	Private Sub EntryChanged()
		Try
			_cfg.DataBinder.IsDirty = True
			Main_RefreshControlPermissions(UserInteractionType.Entry)
		Catch ex As Structures.ScreenDataException
			_cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			_cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
		Finally
			If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
		End Try
	End Sub

#End Region

#Region "Main Business Methods"

	Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
		With _cfg.Fields
			Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

			' A new order with its client given by the caller can be saved straight away.
			If (isDirty OrElse Not .SalesOrderID.HasValue) AndAlso Main_IsValid() Then
				' Example: with the order dirty, SalesOrderID set and ClientID 12, Save is
				' Enabled; with the order clean and SalesOrderID set, Save is Disabled whatever
				' the client.
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
			Else
				.MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
			End If

			' The Cancel caption is reset when nothing has changed and reads &Cancel once there
			' are edits; the button stays enabled either way.
			If Not isDirty Then
				.MainCancelButton.ResetCaption()
			Else
				.MainCancelButton.Caption = "&Cancel"
			End If
			.MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
		End With
	End Sub

	''' <summary>
	''' A chosen client is the only condition checked here.
	''' </summary>
	Public Function Main_IsValid() As Boolean
		With _cfg.Fields
			If Not .ClientID.HasValue Then Return False
		End With
		Return True
	End Function

#End Region

#Region "Main Toolbar"

	Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
		With _cfg
			' The Enabled check is repeated here because KeyDown also calls this method directly.
			If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Enabled Then Return
			' PreSave and Save each stop the sequence by returning False, which leaves the dialog
			' open with its entries.
			If Not .DataBinder.Main_PreSave() Then Return
			If Not .DataBinder.Main_Save() Then Return

			' IsCloseOnSave is True unless it has been changed, and the OK result ends the dialog;
			' otherwise IsInitialised is cleared so that Refresh reloads the controls.
			If .IsCloseOnSave Then
				.DialogForm.DialogResult = DialogResult.OK
			Else
				.IsInitialised = False
				.Refresh()
			End If
		End With
	End Sub

	Public Sub CancelButton_Click(sender As Object, e As EventArgs)
		' Sets the Cancel result on the dialog form, which closes it without saving.
		_cfg.DialogForm.DialogResult = DialogResult.Cancel
	End Sub

#End Region

End Class
End Namespace
