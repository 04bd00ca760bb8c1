' Configures the Titles list screen and drives its life cycle on one Grid tab. Initialise builds
' the screen's helpers once and reuses them on later calls. ShowScreen clears the cached data and
' the grid with events suppressed, then calls Refresh. Refresh reloads the grid through
' BusinessLogic when needed and always recomputes the save and cancel permissions. Each entry
' point sends failures to SetAbortAndClose and then to MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Classes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Grids
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

' ReSharper disable once CheckNamespace
Namespace Title.List
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' This stays False until ShowScreen's first Refresh has run, so that first pass always reloads
    ''' the grid, because RefreshGrids_GridTab reloads whenever the screen is not initialised.
    ''' </summary>
    Property IsInitialised() As Boolean = False
    Property SpawnParameters() As SpawnParameters

    Friend ReadOnly Property Screen As Object
        Get
            ' The panel is looked up again on each call. It is typed Object, so members used on
            ' it, such as ActiveControl and SelectNextControl, are bound late at run time.
            Return ScreenWindow.ScreenPanel.FindPanelById(CloudStreet.WinForms.Constants.View.CONTENT_PANEL, Nothing)
        End Get
    End Property
    Friend ReadOnly Property BusinessLogic() As BusinessLogic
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
            Return _fields
        End Get
    End Property

    Friend Overloads ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

    'Public Methods
    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = spawnParameters
        IsInitialised = False
        ClearAbortAndClose()

        'Sets the screen title.
        ScreenTitle = "Titles"
        Try
            ' Creation order matters: the Controller constructor attaches handlers to members of
            ' Fields and BusinessLogic, so both must exist first. Each object is created only on
            ' the first Initialise and reused after that.
            If _fields Is Nothing Then _fields = New Fields(Me)
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)

            ' The default tab is chosen before the view initialises, so Refresh's tab check sees a
            ' known tab.
            Fields.Tabs.SelectDefaultTab(True)
            _view.Initialise()

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' This runs after either catch block, so any failure during setup ends in the
            ' critical-error handling.
            If IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .GridTab.ControlPermissions.ApplyPermissionType()
            .GridSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        Fields.Tabs.SuspendDrawing()
        ' Events are suppressed while the grid is cleared, so grid handlers such as GridChanged do
        ' not run on the emptied grid.
        WFSV.IsSuppressEvents = True
        ' Dropping the cache makes Grid_DATA.IsValid return False, which forces the next grid
        ' refresh to reload from the database.
        Grid_DATA.CacheItem = Nothing

        'clear GRID
        Fields.Grid.Clear()

        WFSV.IsSuppressEvents = False
        Refresh()
        ' This is set only after Refresh, so the first Refresh runs with IsInitialised still
        ' False.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            Fields.Tabs.SuspendDrawing()
            IsContentShowing = True
            ' Only the "Grid" tab is handled. Any other tab name skips straight to focusing the
            ' initial control.
            Select Case Fields.Tabs.SelectedTab
                Case "Grid"
                    If IsContentShowing Then
                        _businessLogic.RefreshGrids_GridTab(Nothing, Nothing)
                    End If

                    ' Permissions are recomputed on every Grid refresh, even when the grid data
                    ' was not reloaded.
                    _businessLogic.Grid_RefreshControlPermissions(UserInteractionType.Both)
            End Select

            SelectInitialControl()
            If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' Resuming here pairs with the SuspendDrawing call above, even when an exception was
            ' caught.
            Fields.Tabs.ResumeDrawing()
            If IsAbortAndClose Then
                ' Clearing this flag before recomputing permissions lets that pass treat the
                ' screen as clean unless the grid itself is still dirty. This can release the main
                ' form's modal lock before the critical-error handling runs.
                DataBinder.IsDirty = False
                BusinessLogic.Grid_RefreshControlPermissions(UserInteractionType.Both)
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        ' _view exists only after Initialise, so a call before that raises a
        ' NullReferenceException.
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectNext()
        ' This guard allows the call before Initialise has created Fields.
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Return
        Fields.Tabs.SelectNext()
    End Sub

    Public Overrides Sub SelectPrevious()
        If Fields Is Nothing OrElse Fields.Tabs Is Nothing Then Return
        Fields.Tabs.SelectPrevious()
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' InitialControl may be unset, and then nothing gets focus.
        If Not InitialControl Is Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        End If
    End Sub

    Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
        ' With wrap:=True, moving past the last tab stop cycles back to the first one, and the
        ' reverse when going backwards.
        Call Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

End Class
End Namespace
