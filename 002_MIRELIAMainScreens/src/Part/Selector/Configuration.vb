' Builds and owns the part picker screen. Initialise creates the Fields, CustomMethods,
' DataBinder, BusinessLogic, Controller and View in that order. The order matters because
' Controller attaches handlers to Fields and BusinessLogic, so both must already exist. ShowScreen
' discards cached grid data and calls Refresh. On the first pass, Refresh loads the controls, the
' filters and the grid, and IsInitialised is set True only afterwards, so later Refresh calls skip
' the one-time loading. The helper classes reach each other through this object's properties.
Imports MIRELIA.Common.Base
Imports MIRELIA.Common.Enumerations
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Interfaces
Imports MIRELIA.Common.Structures
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Enumerations
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Layout.Panels
Imports MIRELIA.Common.Constants


Namespace Part.Selector
Public Class Configuration
  Inherits CloudStreet.WinForms.Base.Configuration

  Private _view As View
  Private _dataBinder As DataBinder
  Private _businessLogic As BusinessLogic
  Private _controller As Controller
  Private _customMethods As CustomMethods

  ''' <summary>
  ''' Initialise resets the initialisation flags and any recorded abort, so a reused Configuration
  ''' starts like a new one. It then fixes the dialog at 920 by 476. Callers must pass this screen's
  ''' SpawnParameters, because CType throws for any other type.
  ''' </summary>
  Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
    Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
    IsInitialised = False
    MainTab_IsInitialised = False
    ClearAbortAndClose()
    DialogWidth = 920
    DialogHeight = 476
    ScreenTitle = "Select Part"

    Try
      ' Each child is created only when missing. Calling Initialise again therefore keeps the
      ' existing instances along with the handlers the Controller attached to them.
      If _fields Is Nothing Then _fields = New Fields(Me)
      If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)
      If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
      If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
      If _controller Is Nothing Then _controller = New Controller(Me)
      If _view Is Nothing Then _view = New View(Me)

    Catch sdx As ScreenDataException
      SetAbortAndClose(sdx.ErrorType, sdx.Message, , sdx.ParameterText, sdx.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

#Region "Properties"
  Public Property IsInitialised As Boolean = False
  ''' <summary>
  ''' This flag is set only while DataBinder.RefreshTabFilters_MainTab runs during the first
  ''' Refresh.
  ''' </summary>
  Public Property IsScreenTabFilterRefreshInProgress As Boolean = False
  Public Property MainTab_IsInitialised As Boolean = False
  ''' <summary>
  ''' CustomMethods.PostInitialise sets this when a machine model filter exists. When it is set,
  ''' Refresh_Grid shows and queries the grid even with no part, search text or selected filter.
  ''' </summary>
  Public Property IsDisplayOnLoad As Boolean = False
  Public Property SpawnParameters As SpawnParameters
#End Region

#Region "Children"
  Public ReadOnly Property CustomMethods As CustomMethods
    Get
      Return _customMethods
    End Get
  End Property
  Friend Property CustomMethodResult As ICustomMethodResult

#End Region

#Region "Cross Reference"
  ''' <summary>
  ''' The property is typed as Object, so the SelectNextControl call made through it is late-bound.
  ''' </summary>
  Friend ReadOnly Property Screen As Object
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

  ''' <summary>
  ''' Shadows the base Fields with a cast to this screen's Fields type. The instance is the one
  ''' Initialise stores in _fields.
  ''' </summary>
  Friend Shadows ReadOnly Property Fields As Fields
    Get
      Return CType(MyBase.Fields, Fields)
    End Get
  End Property

  Friend ReadOnly Property View As View
    Get
      Return _view
    End Get
  End Property

#End Region

#Region "Overrides"
#Region "ApplyInitialPermissions"
  Public Overrides Sub ApplyInitialPermissions()
    With Fields
      .SearchTextBox.ControlPermissions.ApplyPermissionType()
      .MainCancelButton.ControlPermissions.ApplyPermissionType()
      .MainClearButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub

#End Region

#Region "ShowScreen"
  ''' <summary>
  ''' The cache and grid are emptied before Refresh so the grid cannot show rows from an earlier
  ''' opening. CancelButton is assigned after Refresh so that Esc clicks the main cancel button,
  ''' which BusinessLogic maps to DialogResult.Cancel.
  ''' </summary>
  Public Overrides Sub ShowScreen()
    Grid_DATA.CacheItem = Nothing
    Fields.Grid.Clear()
    Refresh()

    IsInitialised = True
    DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
  End Sub

#End Region

#Region "Refresh"
  Public Overrides Sub Refresh()
    Try
      IsContentShowing = True

      ' The one-time setup runs in this order. Controls come first so PartID is taken from the
      ' spawn parameters. Filters come next. PostInitialise runs last because it reads the machine
      ' model filter set in the step before.
      If Not IsInitialised Then
        _dataBinder.RefreshControls()

        IsScreenTabFilterRefreshInProgress = True
        _dataBinder.RefreshTabFilters_MainTab()
        IsScreenTabFilterRefreshInProgress = False

        _customMethods.PostInitialise()
      End If

      If Not Fields.Grid.IsInitialised Then
        Fields.Grid.Initialise()
      End If

      ' The grid reloads on the first pass, when the grid is dirty, or when Grid_DATA reports an
      ' invalid cache. For example, a second Refresh with a clean grid and a valid cache skips the
      ' query entirely.
      If (Not IsInitialised OrElse Fields.Grid.IsDirty OrElse
          Not Grid_DATA.IsValid()) AndAlso
          IsContentShowing Then
        _dataBinder.Refresh_Grid()
      End If

      SelectInitialControl()

    Catch dex As ScreenDataException
      SetAbortAndClose(dex.ErrorType, dex.Message, , dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If IsAbortAndClose Then
        MainForm.ScreenCriticalError(Me)
      End If
    End Try
  End Sub

#End Region

#Region "GetScreen"
  Public Overrides Function GetScreenView() As LayoutPanel
    Return _view.CreateScreen()
  End Function

#End Region

#Region "KeyDown"
  Public Overrides Sub KeyDown(key As KeyEventArgs)
    _businessLogic.KeyDown(key)
  End Sub
#End Region

#Region "SelectInitialControl"
  Public Overrides Sub SelectInitialControl()
    SelectFirstControl()
  End Sub

  Friend Sub SelectFirstControl()
    ' Focus moves to the first tab stop inside the dialog. The search looks into nested containers
    ' and wraps around the end.
    Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
  End Sub

#End Region
#End Region

End Class
End Namespace
