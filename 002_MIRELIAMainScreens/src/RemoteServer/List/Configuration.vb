Option Explicit On
Option Infer Off

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace RemoteServer.List

  ''' <summary>
  ''' Screen configuration for the remote servers list. It owns the view, data binder, business
  ''' logic and controller, each built against this instance.
  ''' </summary>
  Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' Parts of the screen, each built once in Initialise and reused if Initialise runs again; the
    ''' base class holds the matching _fields.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    Sub New()
      IsInitialised = False
      ' True so that, with valid filters, the first Refresh shows the list at once.
      IsFilterButtonClicked = True
    End Sub
    ''' <summary>
    ''' False until ShowScreen has cleared the grid and run Refresh once; Initialise sets it back to
    ''' False.
    ''' </summary>
    Public Property IsInitialised As Boolean
    Public Property IsFilterButtonClicked As Boolean
    Public Property SpawnParameters As SpawnParameters

    Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
      ' A Nothing argument is replaced by a new SpawnParameters, so the property is never Nothing
      ' after this line.
      Me.SpawnParameters = If(CType(spawnParameters, SpawnParameters), New SpawnParameters())

      IsInitialised = False
      ' Clears any abort left from an earlier run, so the Finally below reports only failures from
      ' this call.
      ClearAbortAndClose()

      ScreenTitle = "Remote Servers"

      Try
        ' Fields goes first because the Controller's constructor hooks events on Fields.Grid and
        ' Fields.AddRemoteServerButton.
        If _fields Is Nothing Then
          _fields = New Fields(Me)
        End If

        If _dataBinder Is Nothing Then
          _dataBinder = New DataBinder(Me)
        End If

        If _businessLogic Is Nothing Then
          _businessLogic = New BusinessLogic(Me)
        End If

        ' After Fields and BusinessLogic: the Controller wires the one to the other.
        If _controller Is Nothing Then
          _controller = New Controller(Me)
        End If

        If _view Is Nothing Then
          _view = New View(Me)
        End If

        ' Selects the default tab, and View.Initialise then selects TAB_GRID, which is the strip's
        ' only tab.
        Fields.Tabs.SelectDefaultTab()

        _view.Initialise()

      Catch ex As Common.Structures.ScreenDataException
        ' A data error carries its own error type and messages into the abort; anything else is
        ' recorded as an unhandled screen exception.
        SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
      Finally
        ' Runs on success and failure alike, so a screen that set the abort flag in either Catch
        ' is handed to MainForm as a critical error.
        If IsAbortAndClose() Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub
    ''' <summary>
    ''' Only the tab and the Add button are applied here; the grid's permissions are applied each
    ''' time DataBinder.Refresh_Grid reloads it.
    ''' </summary>
    Public Overrides Sub ApplyInitialPermissions()
      With Fields
        .GridTab.ControlPermissions.ApplyPermissionType()
        .AddRemoteServerButton.ControlPermissions.ApplyPermissionType()
      End With
    End Sub
    Public Overrides Sub ShowScreen()
      ' Drawing is suspended here and resumed by the Finally of the Refresh call below.
      Fields.Tabs.SuspendDrawing()

      ' Events are suppressed only while the cache item and the grid are cleared, and are turned
      ' back on before Refresh runs.
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

      Grid_DATA.CacheItem = Nothing
      Fields.Grid.Clear()

      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
      Me.Refresh()

      IsInitialised = True
    End Sub
    ''' <summary>
    ''' Any failure inside is turned into an abort, and drawing is resumed in Finally even then.
    ''' </summary>
    Public Overrides Sub Refresh()
      Try
        Fields.Tabs.SuspendDrawing()

        ' No filters: the list always shows.
        IsContentShowing = True


        ' Only the selected tab is refreshed; with TAB_GRID the grid tab's handler runs with no
        ' sender or event args.
        Select Case Fields.Tabs.SelectedTab
          Case TAB_GRID
            If IsContentShowing = True Then
              _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
            End If
        End Select

        SelectInitialControl()

        Common.Helpers.APSV.RefreshMenuCount(ScreenWindow.Name)

        If Common.Helpers.APSV.IsRefreshMenuCount = True Then
          MainForm.RefreshMenuItems()
        End If

      Catch ex As Common.Structures.ScreenDataException
        SetAbortAndClose(CType(ex.ErrorType, Integer), ex.Message, , ex.ParameterText, ex.UserErrorMessage)
      Catch ex As Exception
        SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
      Finally
        Fields.Tabs.ResumeDrawing()
        If IsAbortAndClose() Then MainForm.ScreenCriticalError(Me)
      End Try
    End Sub
    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
      Return _view.CreateScreen()
    End Function
    Public Overrides Sub KeyDown(key As KeyEventArgs)
      _businessLogic.KeyDown(key)
    End Sub
    Public Overrides Sub SelectNext()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectNext()
      End If
    End Sub
    Public Overrides Sub SelectPrevious()
      If Fields IsNot Nothing AndAlso Fields.Tabs IsNot Nothing Then
        Fields.Tabs.SelectPrevious()
      End If
    End Sub
    Public Overrides Sub SelectInitialControl()
      If InitialControl IsNot Nothing Then
        InitialControl.Focus()
        InitialControl.Select()
      Else
        ' Without an initial control, focus goes to the first tab-stop control inside the content
        ' panel, wrapping round if needed.
        Screen.SelectNextControl(Screen, True, True, True, True)
      End If
    End Sub
    ''' <summary>
    ''' Moves focus from currentControl to the next or previous tab stop in the content panel,
    ''' including nested controls and wrapping at the ends.
    ''' </summary>
    Friend Sub SelectNextControl(ByVal currentControl As Control, isForward As Boolean)
      With Screen
        .SelectNextControl(currentControl, isForward, True, True, True)
      End With
    End Sub

#Region "Properties"
    ''' <summary>
    ''' The content panel that View.CreateScreen tags with CONTENT_PANEL; it is typed Object, so the
    ''' SelectNextControl calls on it are late-bound.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
      Get
        Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL)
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
#End Region
  End Class
End Namespace
