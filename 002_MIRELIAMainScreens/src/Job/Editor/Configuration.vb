' Sets up the "Add New Service Call" dialog and coordinates the objects that run it. Initialise
' builds the fields, custom methods, data binder, business logic, controller and view, passing
' each this configuration so they can reach one another through its properties. ShowScreen clears
' the cached screen data, refreshes, maps the Enter and Escape keys to the Save and Cancel
' buttons, loads the initial values and only then marks the screen initialised. Any exception in
' Initialise or Refresh is turned into an abort-and-close state and reported to the main form as a
' critical screen error.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Structures
Imports Mirelia.Common.Helpers
Imports Mirelia.Common.Structures

Namespace Job.Editor
	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

#Disable Warning CS1591 ' Missing XML comment for publicly visible type or member

	Private _view As View
	Private _dataBinder As DataBinder
	Private _businessLogic As BusinessLogic
	Private _controller As Controller
	Private _customMethods As CustomMethods
	''' <summary>
	''' Stays False until ShowScreen finishes, so Refresh always reloads the controls before the
	''' first show.
	''' </summary>
	Public Property IsInitialised As Boolean = False
	Public Property SpawnParameters As SpawnParameters
	Friend Property CustomMethodResult As ICustomMethodResult
	Friend Property IsCloseOnSave As Boolean = True
	Friend Property IsResetOnSave As Boolean = False
#Enable Warning CS1591 ' Missing XML comment for publicly visible type or member

	Friend ReadOnly Property Screen As Object
		Get
			Return MyBase.DialogForm
		End Get
	End Property

	Friend ReadOnly Property BusinessLogic As BusinessLogic
		Get
			Return _businessLogic
		End Get
	End Property

	Friend ReadOnly Property DataBinder As DataBinder
		Get
			Return _dataBinder
		End Get
	End Property

	Friend ReadOnly Property Fields As Fields
		Get
			Return CType(_fields, Fields)
		End Get
	End Property

	Friend ReadOnly Property IsCancelButtonActive As Boolean
		Get
			' Compares by control name, so this is True only while the focused control is named
			' exactly CancelButton.
			Return Me.Screen.ActiveControl.Name = "CancelButton"
		End Get
	End Property

	Friend ReadOnly Property CustomMethods As CustomMethods
		Get
			Return _customMethods
		End Get
	End Property


	Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

		Me.SpawnParameters = spawnParameters
		' Resets both flags so that a configuration that is initialised again starts with a clean
		' state.
		Me.IsInitialised = False
		Me.ClearAbortAndClose()

		Me.DialogWidth = 620
		Me.DialogHeight = 313


		Me.ScreenTitle = "Add New Service Call"

		Try

			' The order matters: Controller's constructor attaches handlers to Fields controls and
			' BusinessLogic methods, so both must exist before it. Each object is created only
			' when missing, so calling Initialise again keeps the existing instances.
			If Me.Fields Is Nothing Then _fields = New Fields(Me)
			If Me._customMethods Is Nothing Then Me._customMethods = New CustomMethods(Me)

			If Me._dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
			If Me._businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
			If Me._controller Is Nothing Then Me._controller = New Controller(Me)
			If Me._view Is Nothing Then Me._view = New View(Me)

			Me._customMethods.Initialise()

		Catch ScreenDataException As ScreenDataException
			Me.SetAbortAndClose(ScreenDataException.ErrorType, ScreenDataException.Message, Nothing, ScreenDataException.ParameterText, ScreenDataException.UserErrorMessage, Nothing)
		Catch ex As Exception
			Me.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			' This runs in Finally so that a failure caught above is still reported, even though
			' the exception itself is not rethrown.
			If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , )
		End Try

	End Sub

	Public Overrides Sub ApplyInitialPermissions()

		With Me.Fields
			.ClientIDSelector.ControlPermissions.ApplyPermissionType()
			.ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
			.ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
			.JobDateDatePicker.ControlPermissions.ApplyPermissionType()
			.JobDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
			.JobTypeIDComboBox.ControlPermissions.ApplyPermissionType()
			.JobTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.MachineIDComboBox.ControlPermissions.ApplyPermissionType()
			.MachineIDComboBox_Label.ControlPermissions.ApplyPermissionType()
			.MainSaveButton.ControlPermissions.ApplyPermissionType()
		End With

	End Sub

	Public Overrides Sub ShowScreen()
		' Suppresses events so that clearing the cached items does not trigger change handlers on
		' the bound controls.
		WFSV.IsSuppressEvents = True
		SCREENDATA.CacheItem = Nothing
		SCREENDATA.JobTypeIDComboBox_CACHEITEM = Nothing
		SCREENDATA.MachineIDComboBox_CACHEITEM = Nothing
		WFSV.IsSuppressEvents = False
		Me.Refresh()
		' With these settings WinForms presses Save on Enter and Cancel on Escape.
		CType(MyBase.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
		CType(MyBase.DialogForm, Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl
		' Initial values are applied after Refresh has loaded the controls, and the screen is
		' flagged as initialised only after that.
		Me.DataBinder.SetControlInitialValues()
		Me.IsInitialised = True
	End Sub

	Public Overrides Sub Refresh()

		Try

			' The controls are reloaded on the first refresh, when the binder reports unsaved
			' changes, or when the screen data is invalid. Otherwise the current control values
			' are left as they are.
			If Not Me.IsInitialised OrElse Me._dataBinder.IsDirty OrElse Not SCREENDATA.IsValid Then
				Me._dataBinder.RefreshControls()
			End If

			Me.IsContentShowing = True

			' Permissions and business state are recalculated on every refresh, whether or not the
			' controls were reloaded.
			Me._businessLogic.Main_RefreshControlPermissions(UserInteractionType.Both, Nothing)
			Me._businessLogic.RefreshState()
			Me.SelectInitialControl()

			If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

		Catch ScreenDataException As ScreenDataException
			Me.SetAbortAndClose(ScreenDataException.ErrorType, ScreenDataException.Message, Nothing, ScreenDataException.ParameterText, ScreenDataException.UserErrorMessage, Nothing)
		Catch ex As Exception
			Me.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
		Finally
			If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, , )
		End Try

	End Sub

	Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
		Return Me._view.CreateScreen
	End Function

	Public Overrides Sub KeyDown(key As KeyEventArgs)
		Me._businessLogic.KeyDown(key)
	End Sub

	Public Overrides Sub SelectInitialControl()
		' Uses the configured initial control if there is one; otherwise falls back to the first
		' tab stop.
		If MyBase.InitialControl IsNot Nothing Then
			MyBase.InitialControl.Focus()
			MyBase.InitialControl.Select()
		Else
			Me.SelectFirstControl()
		End If
	End Sub

	Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
		Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
	End Sub

	Friend Sub SelectFirstControl()
		' Starting from the screen itself with nested and wrap set, this moves focus to the first
		' tab-stop control anywhere inside it.
		Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
		If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
	End Sub

End Class

End Namespace
