' Holds the merge-machine-model editor's settings and owns its parts: Fields, DataBinder,
' BusinessLogic, Controller and View. Each part is built with a reference back to this object, so
' the parts reach one another through it. Initialise sizes and titles the dialog and creates the
' parts once. ShowScreen clears cached screen data, refreshes and binds the Enter and Escape keys.
' Refresh reloads controls when needed, recomputes permissions, subtitle and state, and then sets
' focus. Failures anywhere are funnelled into SetAbortAndClose and reported as a critical screen
' error.
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Layout.Panels

Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Reporting
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings

Namespace MachineModel_Merge.Editor

	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Public Sub New()
			MyBase.New()


			IsInitialised = False

			' By default a successful save closes the dialog rather than reloading or resetting
			' it.
			IsCloseOnSave = True
			IsResetOnSave = False

		End Sub


		Public Property IsInitialised As Boolean

		''' <summary>
		''' Shadows the base property so callers get the editor's own SpawnParameters type;
		''' BusinessLogic writes the saved MachineModelID back into it before refreshing.
		''' </summary>
		Public Shadows Property SpawnParameters As SpawnParameters
		Friend Property IsCloseOnSave As Boolean
		Friend Property IsResetOnSave As Boolean

		Friend ReadOnly Property Screen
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

		Friend Shadows ReadOnly Property Fields As Fields
			Get
				Return CType(_fields, Fields)
			End Get
		End Property

		''' <summary>
		''' True only when the focused control's name is exactly CancelButton.
		''' </summary>
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				Return (Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property


		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)

			Me.SpawnParameters = spawnParameters

			IsInitialised = False

			Me.ClearAbortAndClose()

			Me.DialogWidth = 620
			Me.DialogHeight = 284

			Me.ScreenTitle = "Merge Machine Model"


			Try
				' Each part is created only if missing, so repeated Initialise calls reuse them.
				' Order matters: Controller's constructor wires handlers to Fields and
				' BusinessLogic, so both must exist before it.
				If _fields Is Nothing Then _fields = New Fields(Me)

				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)

			Catch edex As ScreenDataException
				Me.SetAbortAndClose(edex.ErrorType, edex.Message, Nothing, edex.ParameterText, edex.UserErrorMessage, Nothing)


			Catch ex As Exception
				Me.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

			Finally
				If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields

				.MachineModelNumberTextBox.ControlPermissions.ApplyPermissionType()
				.MachineModelNumberTextBox_Label.ControlPermissions.ApplyPermissionType()

				.MachineRangeNameTextBox.ControlPermissions.ApplyPermissionType()
				.MachineRangeNameTextBox_Label.ControlPermissions.ApplyPermissionType()

				.NewMachineModelIDComboBox.ControlPermissions.ApplyPermissionType()
				.NewMachineModelIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.MainSaveButton.ControlPermissions.ApplyPermissionType()

			End With
		End Sub


		Public Overrides Sub ShowScreen()

			' Both caches are cleared so the next refresh loads fresh data.
			WFSV.IsSuppressEvents = True
			SCREENDATA.CacheItem = Nothing
			SCREENDATA.NewMachineModelIDComboBox_CACHEITEM = Nothing
			WFSV.IsSuppressEvents = False

			Refresh()

			' Enter then triggers the Save button and Escape the Cancel button.
			DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
			DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

			DataBinder.SetControlInitialValues()

			' Set last, so the Refresh above ran with IsInitialised False and therefore reloaded
			' the controls.
			IsInitialised = True
		End Sub

		Public Overrides Sub Refresh()
			Try
				' Skips reloading only when the screen is initialised, clean and holds valid
				' screen data. For example, any first refresh reloads, and so does a refresh while
				' the screen is dirty.
				If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then
					_dataBinder.RefreshControls()
				End If

				Me.IsContentShowing = True
				_businessLogic.Main_RefreshControlPermissions(UserInteractionType.Both)

				Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()

				_businessLogic.RefreshState()
				SelectInitialControl()

				' Menu counts are refreshed only when the application flag asks for it.
				If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

			Catch edex As ScreenDataException
				Me.SetAbortAndClose(edex.ErrorType, edex.Message, Nothing, edex.ParameterText, edex.UserErrorMessage, Nothing)

			Catch ex As Exception
				Me.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)

			Finally
				If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
			End Try
		End Sub


		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen
		End Function


		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub


		Public Overrides Sub SelectInitialControl()

			If Not (InitialControl Is Nothing) Then
				InitialControl.Focus()
				InitialControl.Select()

			Else
				SelectFirstControl()
			End If
		End Sub


		''' <summary>	Selects the next control. </summary>
		Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
			' Moves among tab stops, including nested ones, wrapping at either end.
			Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
		End Sub

		Friend Sub SelectFirstControl()

			' Searching forward from the form itself lands on the first tab stop.
			Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

			If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()

		End Sub

	End Class

End Namespace
