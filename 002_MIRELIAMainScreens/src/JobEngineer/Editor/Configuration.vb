' Builds and runs the Add Engineer dialog. Initialise creates the Fields, DataBinder,
' BusinessLogic, Controller and View objects, each passed this configuration. ShowScreen clears
' the cached screen data, refreshes, binds Enter and Escape to the Save and Cancel buttons, and
' sets the initial control values. Refresh reloads the controls, permissions and state. Any
' exception raised while building or refreshing sets the abort flag, and the Finally block then
' hands the screen to MainForm.ScreenCriticalError, which logs the error and closes the screen.
Imports CloudStreet.WinForms.Settings

Namespace JobEngineer.Editor
''' <summary>
''' Holds the fields, binder, logic, controller and view of the Add Engineer dialog.
''' </summary>
Public Class Configuration
	Inherits CloudStreet.WinForms.Base.Configuration

#Region "Private members"

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller

#End Region

#Region "Common formwide properties"

	Public Property IsInitialised As Boolean = False
	Public Property SpawnParameters As SpawnParameters
	''' <summary>
	''' Save closes the dialog and does not reset it by default.
	''' </summary>
	Friend Property IsCloseOnSave As Boolean = True
	Friend Property IsResetOnSave As Boolean = False

#End Region

#Region "Variables Set On Initialise"

#End Region

#Region "Shortcut properties to objects"
	Friend ReadOnly Property Screen() As Object
		Get
			Return DialogForm
		End Get
	End Property

	Friend ReadOnly Property BusinessLogic() As BusinessLogic
		Get
			Return _businessLogic
		End Get
	End Property

	Friend ReadOnly Property DataBinder() As DataBinder
		Get
			Return _dataBinder
		End Get
	End Property

	Friend ReadOnly Property Fields() As Fields
		Get
			Return _fields
		End Get
	End Property

	''' <summary>
	''' Screen is typed Object, so ActiveControl.Name is resolved late-bound at run time.
	''' </summary>
	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			Return Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property

#End Region

#Region "Initialise section"

	Public Overrides Sub Initialise(newSpawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

		SpawnParameters = newSpawnParameters
		' Every Initialise call clears IsInitialised, so the next ShowScreen refresh reloads the
		' controls.
		IsInitialised = False
		' The abort flag is cleared first, so an abort left from an earlier run cannot reach the
		' Finally check below.
		ClearAbortAndClose()

		DialogWidth = 620
		DialogHeight = 226
		ScreenTitle = "Add Engineer"

		Try
			' Each object is created only when missing, so a repeated Initialise reuses the
			' existing instances. Controller comes after Fields and BusinessLogic because its
			' constructor attaches their events.
			If _fields Is Nothing Then _fields = New Fields(Me)
			If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
			If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
			If _controller Is Nothing Then _controller = New Controller(Me)
			If _view Is Nothing Then _view = New View(Me)
		Catch ex As Structures.ScreenDataException
			SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
		Finally
			If IsAbortAndClose Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try

	End Sub

#End Region

#Region "Setting Permissions"

	Public Overrides Sub ApplyInitialPermissions()
		With Me.Fields

			.EngineerUIDComboBox.ControlPermissions.ApplyPermissionType()
			.EngineerUIDComboBox_Label.ControlPermissions.ApplyPermissionType()

			.MainSaveButton.ControlPermissions.ApplyPermissionType()

		End With
	End Sub

#End Region

#Region "ShowScreen section"

	Public Overrides Sub ShowScreen()

		' Events are suppressed while the cache item is cleared so that no handler reacts to the
		' clearing.
		Settings.WFSV.IsSuppressEvents = True
		SCREENDATA.CacheItem = Nothing
		Settings.WFSV.IsSuppressEvents = False

		' IsInitialised is still False at this point, so this Refresh always reloads the controls
		' before the initial values are set.
		Refresh()

		CType(DialogForm, Form).AcceptButton = Fields.MainSaveButton.ButtonControl
		CType(DialogForm, Form).CancelButton = Fields.MainCancelButton.ButtonControl

		DataBinder.SetControlInitialValues()

		IsInitialised = True

	End Sub

#End Region

#Region "Refresh section"

	Public Overrides Sub Refresh()
		Try
			' Controls reload when the screen is not yet initialised, when the binder is dirty, or
			' when SCREENDATA is not valid. An initialised, clean screen with valid data keeps its
			' controls.
			If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
				_dataBinder.RefreshControls()
			End If

			IsContentShowing = True

			_businessLogic.Main_RefreshControlPermissions(UserInteractionType.None)

			_businessLogic.RefreshState()

			SelectInitialControl()

			' When the shared flag asks for it, MainForm.RefreshMenuItems recounts the top menu
			' options and clears the flag.
			If Common.Helpers.APSV.IsRefreshMenuCount Then
				MainForm.RefreshMenuItems()
			End If

		Catch ex As Structures.ScreenDataException
			SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
		Catch ex As Exception
			SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
		Finally
			If IsAbortAndClose Then
				MainForm.ScreenCriticalError(Me)
			End If
		End Try
	End Sub

#End Region

#Region "GetScreenView section"

	Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
		Return _view.CreateScreen()
	End Function

#End Region

#Region "KeyDown section"

	Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
		_businessLogic.KeyDown(key)
	End Sub

#End Region

#Region "SelectInitialControl section"

	Public Overrides Sub SelectInitialControl()
		If InitialControl IsNot Nothing Then
			InitialControl.Focus()
			InitialControl.Select()
		Else
			SelectFirstControl()
		End If
	End Sub

	Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
		Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	Friend Sub SelectFirstControl()
		' Starting from the form itself with wrap on selects the first tab stop on the screen.
		Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		'  highlight the text in the first text box
		If TypeOf Screen.ActiveControl Is Controls.TextBoxes.NonMaskedTextBox Then
			CType(Screen.ActiveControl, Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
		End If

	End Sub

#End Region

End Class
End Namespace
