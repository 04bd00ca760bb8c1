' Sets up and drives the supplier picker dialog. Initialise creates Fields, DataBinder,
' BusinessLogic, Controller and View in that order, which the Controller needs because it reads
' Fields and BusinessLogic from this object; each is created once and reused on later calls.
' ShowScreen clears the cached grid data and runs Refresh before marking the screen initialised,
' so that first Refresh resets the controls and loads the spawn SupplierID. A ScreenDataException
' or any other exception during setup or refresh records an abort and calls
' MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Structures

Namespace Supplier.Selector

	Public Class Configuration
		Inherits CloudStreet.WinForms.Base.Configuration

		Private _view As View
		Private _dataBinder As DataBinder
		Private _businessLogic As BusinessLogic
		Private _controller As Controller

		Public Property IsInitialised As Boolean = False
		Public Property MainTab_IsInitialised As Boolean = False
		Public Property IsDisplayOnLoad As Boolean = False

		Public Property SpawnParameters As SpawnParameters

#Region "Child class Properties"
		Friend ReadOnly Property Screen() As Object
			Get
				Return DialogForm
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
				Return DirectCast(MyBase.Fields, Fields)
			End Get
		End Property

		Friend ReadOnly Property View As View
			Get
				Return _view
			End Get
		End Property
#End Region

		''' <summary>
		''' A parameters object of another type makes this cast throw InvalidCastException before
		''' the Try below.
		''' </summary>
		Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
			Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)

			' Resetting these flags puts a reused configuration through first-load behaviour
			' again.
			IsInitialised = False
			MainTab_IsInitialised = False
			ClearAbortAndClose()

			DialogWidth = 470
			DialogHeight = 476
			ScreenTitle = "Select Supplier"

			Try
				If _fields Is Nothing Then _fields = New Fields(Me)
				If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
				If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
				If _controller Is Nothing Then _controller = New Controller(Me)
				If _view Is Nothing Then _view = New View(Me)
			Catch upEx As ScreenDataException
				SetAbortAndClose(upEx.ErrorType,
								 upEx.Message,
								 Nothing,
								 upEx.ParameterText,
								 upEx.UserErrorMessage
								 )
			Catch ex As Exception
				SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException,
								 , ex)
			Finally
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try
		End Sub

		Public Overrides Sub ApplyInitialPermissions()
			With Fields
				.SearchTextBox.ControlPermissions.ApplyPermissionType()

				.MainCancelButton.ControlPermissions.ApplyPermissionType()
				.MainClearButton.ControlPermissions.ApplyPermissionType()
			End With
		End Sub

		Public Overrides Sub ShowScreen()
			' Dropping the cache item makes Grid_DATA.IsValid return False, so the Refresh below
			' reloads the grid.
			Grid_DATA.CacheItem = Nothing
			Fields.Grid.Clear()
			Refresh()

			IsInitialised = True
			' Esc on the dialog then clicks the Cancel button, whose handler sets DialogResult to
			' Cancel.
			DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
		End Sub

		Public Overrides Sub Refresh()
			Try
				IsContentShowing = True

				' This runs only before ShowScreen sets IsInitialised, which is where the spawn
				' SupplierID is loaded.
				If IsInitialised = False Then _dataBinder.RefreshControls()
				If Not Fields.Grid.IsInitialised Then Fields.Grid.Initialise()

				' The grid reloads on first load, when flagged dirty, or when its cached data is
				' missing or expired; otherwise the current rows stay.
				If Not IsInitialised OrElse Fields.Grid.IsDirty OrElse Not Grid_DATA.IsValid Then
					If IsContentShowing Then
						_dataBinder.Refresh_Grid()
					End If
				End If
				SelectInitialControl()

			Catch upEx As ScreenDataException
				SetAbortAndClose(upEx.ErrorType,
								 upEx.Message,
								 Nothing,
								 upEx.ParameterText,
								 upEx.UserErrorMessage
								 )
			Catch ex As Exception
				SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException,
								 Nothing, ex
						)
			Finally
				If IsAbortAndClose Then
					MainForm.ScreenCriticalError(Me)
				End If
			End Try

		End Sub

		Public Overrides Function GetScreenView() As LayoutPanel
			Return _view.CreateScreen()
		End Function

		Public Overrides Sub KeyDown(key As KeyEventArgs)
			_businessLogic.KeyDown(key)
		End Sub

		Public Overrides Sub SelectInitialControl()
			SelectFirstControl()
		End Sub

		Friend Sub SelectFirstControl()
			' Moves focus to the first tab-stop control inside the dialog, searching nested
			' containers and wrapping around.
			DirectCast(Screen, Object).
			  SelectNextControl(
						ctl:=Screen,
						forward:=True,
						tabStopOnly:=True,
						nested:=True,
						wrap:=True
				 )
		End Sub

	End Class
End Namespace
