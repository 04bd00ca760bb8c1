' Sets up and drives the dialog for adding or editing a single issue action. Initialise builds the
' Fields, DataBinder, BusinessLogic, Controller and View objects, and all of them share this
' configuration. ShowScreen clears cached screen data, calls Refresh to load controls, permissions
' and state, and only then marks the screen initialised. Data exceptions and unexpected exceptions
' during setup or refresh become an abort-and-close state, which is reported through
' MainForm.ScreenCriticalError. The IsInitialised flag is what lets DataBinder tell a first load
' from a later reload.
Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms.Constants
Imports MIRELIA.Common.Structures
Imports System.Windows.Forms
Imports System.Exception
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers
Namespace IssueAction.Editor
	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration
		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller
		Public Sub New()
			MyBase.New()

			Me.IsInitialised = False
			Me.IsCloseOnSave = True
			Me.IsResetOnSave = False

		End Sub
		Public Property IsInitialised As Boolean
		Public Property SpawnParameters As SpawnParameters
		Friend Shadows Property IsCloseOnSave As Boolean
		Friend Shadows Property IsResetOnSave As Boolean

		Friend Overloads ReadOnly Property Screen As Object
			Get
				Return Me.DialogForm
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
		Friend ReadOnly Property IsCancelButtonActive As Boolean
			Get
				' Compares by control name, so it depends on the cancel control being named
				' exactly "CancelButton".
				Return (Me.Screen.ActiveControl.Name = "CancelButton")
			End Get
		End Property

		''' <summary>
		'''    called during the very first phase of spawning the window
		'''    Is loaded only once, like a new() equivalent for the configuration class
		''' </summary>
		Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
			Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
			' Reset here so that the first Refresh, called from ShowScreen, runs DataBinder's
			' first-load branch and reads the spawn parameters.
			Me.IsInitialised = False
			Me.ClearAbortAndClose()

			Me.DialogWidth = 620
			Me.DialogHeight = 400
			Me.ScreenTitle = "Action"

			Try
				' Each helper is created only once. Controller must come after Fields and
				' BusinessLogic because its constructor subscribes Fields' events to BusinessLogic
				' handlers, and the null checks keep a repeated Initialise from subscribing the
				' same handlers twice.
				If _fields Is Nothing Then
					_fields = New Fields(Me)
				End If
				If _dataBinder Is Nothing Then
					_dataBinder = New DataBinder(Me)
				End If
				If _businessLogic Is Nothing Then
					_businessLogic = New BusinessLogic(Me)
				End If
				If _controller Is Nothing Then
					_controller = New Controller(Me)
				End If
				If _view Is Nothing Then
					_view = New View(Me)
				End If
			Catch sdex As Structures.ScreenDataException
				Me.SetAbortAndClose(sdex.ErrorType, sdex.Message, Nothing, sdex.ParameterText, sdex.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
			Finally
				' Runs whether or not an exception occurred, so a failure recorded by either Catch
				' triggers the critical-error report.
				If Me.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try


		End Sub
		Public Overrides Sub ApplyInitialPermissions()
			With Me.Fields
				.ActionDetailsTextBox.ControlPermissions.ApplyPermissionType()
				.ActionDetailsTextBox_Label.ControlPermissions.ApplyPermissionType()
				.Close_IssueCheckBox.ControlPermissions.ApplyPermissionType()
				.Close_IssueCheckBox_Label.ControlPermissions.ApplyPermissionType()
				.JobIDComboBox.ControlPermissions.ApplyPermissionType()
				.JobIDComboBox_Label.ControlPermissions.ApplyPermissionType()
				.AddedByUIDComboBox.ControlPermissions.ApplyPermissionType()
				.AddedByUIDComboBox_Label.ControlPermissions.ApplyPermissionType()

				.MainSaveButton.ControlPermissions.ApplyPermissionType()
				.MainDeleteButton.ControlPermissions.ApplyPermissionType()
			End With

		End Sub
		Public Overrides Sub ShowScreen()
			' Cached rows from a previous showing are dropped while events are suppressed, so the
			' following Refresh has to load fresh data.
			WFSV.IsSuppressEvents = True

			SCREENDATA.CacheItem = Nothing
			SCREENDATA.JobIDComboBox_CACHEITEM = Nothing
			SCREENDATA.AddedByUIDComboBox_CACHEITEM = Nothing


			WFSV.IsSuppressEvents = False

			Me.Refresh()

			Me.DialogForm.AcceptButton = Me.Fields.MainSaveButton.ButtonControl
			Me.DialogForm.CancelButton = Me.Fields.MainCancelButton.ButtonControl

			'	set return values to nothing to avoid errors from no record
			Me.DataBinder.SetControlInitialValues()
			' Set last, so the Refresh above still runs the first-load branch that blanks the
			' fields and takes ActionID and IssueID from SpawnParameters.
			Me.IsInitialised = True
		End Sub
		''' <summary>
		''' refreshes all screen controls (re-reads data from DB) - SELECT
		''' </summary>
		''' <remarks>
		''' may occurr more than one time (after add new action or update action or delete action)
		''' </remarks>
		Public Overrides Sub Refresh()
			Try
				' Equivalent to: not yet initialised, or dirty, or screen data not valid. Example:
				' if the screen is initialised, not dirty and the data is valid, the reload is
				' skipped and only permissions, state and focus are refreshed.
				If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then 'independent of INITIALISED, a refresh of data has to take place
					_dataBinder.RefreshControls()
				End If

				Me.IsContentShowing = True
				
				_businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)
				_businessLogic.RefreshState()


				Me.SelectInitialControl()

				If APSV.IsRefreshMenuCount Then
					MainForm.RefreshMenuItems()
				End If

			Catch sdex As Structures.ScreenDataException
				Me.SetAbortAndClose(sdex.ErrorType, sdex.Message, Nothing, sdex.ParameterText, sdex.UserErrorMessage)
			Catch ex As Exception
				Me.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
			Finally
				If Me.IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function
		Public Overrides Sub KeyDown(ByVal key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()
			If (Me.InitialControl IsNot Nothing) Then
				Me.InitialControl.Focus()
				Me.InitialControl.Select()
			Else
				Me.SelectFirstControl()
			End If
		End Sub
		Friend Sub SelectNextControl(ByVal currentControl As Control, ByVal isForward As Boolean)
			Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

		End Sub
		Friend Sub SelectFirstControl()
			' Starting from the form itself with wrap on selects the first tab-stop control in tab
			' order, and a NonMaskedTextBox then has its selection reset.
			Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)


			If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
				CType(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
			End If
		End Sub


	End Class
	''' <summary>
	''' Immutable set of screen-mode flags; the read-only auto-properties can only be assigned
	''' through their backing fields in the constructor.
	''' </summary>
	Public Structure State
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property IsComplete As Boolean

		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal IsComplete As Boolean)
			_Add = Add
			_Edit = Edit
			_IsComplete = IsComplete
		End Sub
	End Structure
End Namespace
