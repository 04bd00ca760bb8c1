Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace SalesOrder.Editor

    ''' <summary>
    ''' The "Add Order" dialog: a client and an order type. On save it closes with OK and its
    ''' Fields carry the new SalesOrderID to the caller, which opens the order's details.
    ''' </summary>
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration
        'Members
        Private _view As View
        ''' <summary>
        ''' Built once each in Initialise and reused if Initialise runs again.
        ''' </summary>
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        'Properties
        Public Property IsInitialised As Boolean = False
        ''' <summary>
        ''' Set by a direct cast, so it is Nothing when the caller passes none.
        ''' </summary>
        Public Property SpawnParameters As SpawnParameters
        ''' <summary>
        ''' Read by MainSaveButton_Click: True closes the dialog with OK after a save, and False
        ''' reloads the controls instead.
        ''' </summary>
        Friend Property IsCloseOnSave As Boolean = True

        ''' <summary>
        ''' The dialog form itself; it is untyped, so calls such as SelectNextControl on it are
        ''' late-bound.
        ''' </summary>
        Friend ReadOnly Property Screen
            Get
                Return DialogForm
            End Get
        End Property

        ''' <summary>
        ''' Accessors for the parts that Initialise builds; each is Nothing until then.
        ''' </summary>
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

        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        'Methods
        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 620
            DialogHeight = 260
            ScreenTitle = "Add Order"

            Try
                ' Controller must come after Fields and BusinessLogic because its constructor wires
                ' their events; each part is created only once.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As ScreenDataException
                ' Unlike the list screen, only the exception's type, parameter text and user
                ' message are passed on, not its message.
                SetAbortAndClose(ex.ErrorType, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

#Region "Permissions"
        ''' <summary>
        ''' Applies the starting permissions of both inputs, their labels and the Save button;
        ''' Save's modal permission is then set by Main_RefreshControlPermissions.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .OrderTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .OrderTypeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
#End Region

        ''' <summary>
        ''' Order matters: Refresh runs while IsInitialised is still False, so it reloads the
        ''' controls. The accept and cancel buttons are set next, then the initial values, and only
        ''' then is the screen marked initialised.
        ''' </summary>
        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            Me.Refresh()
            ' Enter saves and Escape closes through the form's accept and cancel buttons.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' The editor only adds orders, so it holds no cached order row: the controls are
                ' reloaded unless the screen is initialised and has no unsaved changes.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) Then
                    ' Example: before ShowScreen finishes, IsInitialised is False and the controls
                    ' reload; once initialised, IsDirty False skips the reload and IsDirty True
                    ' reloads as well.
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                ' Sets Save and Cancel for the current dirty state and client after any reload.
                _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)
                SelectInitialControl()
                ' Unlike the list screen, no menu count is refreshed here; the menu is redrawn
                ' only when the helper flag is set.
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Without an initial control, focus goes to the first tab stop of the dialog form.
            If InitialControl Is Nothing Then
                SelectFirstControl()
            Else
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        ''' <summary>
        ''' Used by F7 and F8 in BusinessLogic.KeyDown; it moves through tab stops only, includes
        ''' nested controls and wraps at the ends.
        ''' </summary>
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()
            Screen.SelectNextControl(Screen, True, True, True, True)
        End Sub

    End Class

End Namespace
