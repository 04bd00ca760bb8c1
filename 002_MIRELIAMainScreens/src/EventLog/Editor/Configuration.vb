Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace EventLog.Editor

    ''' <summary>
    ''' Screen configuration for one event of the event log, opened from the event log list.
    ''' </summary>
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        Friend ReadOnly Property Screen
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

        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = If(CType(spawnParameters, SpawnParameters), New SpawnParameters())
            IsInitialised = False
            ClearAbortAndClose()

            DialogWidth = 780
            DialogHeight = 720
            ScreenTitle = "Event"

            Try
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                ' After Fields and BusinessLogic: the Controller wires the one to the other.
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, parameterText:=ex.ParameterText, userErrorMessage:=ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

#Region "Permissions"
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .JobNameTextBox.ControlPermissions.ApplyPermissionType()
                .JobNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .EventStatusNameTextBox.ControlPermissions.ApplyPermissionType()
                .EventStatusNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .EventTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .EventTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .StartDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .StartDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .EndDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .EndDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ScheduleNameTextBox.ControlPermissions.ApplyPermissionType()
                .ScheduleNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .SchedulerNameTextBox.ControlPermissions.ApplyPermissionType()
                .SchedulerNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .RequestedByNameTextBox.ControlPermissions.ApplyPermissionType()
                .RequestedByNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ParameterTextTextBox.ControlPermissions.ApplyPermissionType()
                .ParameterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .JobErrorMessageTextBox.ControlPermissions.ApplyPermissionType()
                .JobErrorMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
                .NotesTextBox.ControlPermissions.ApplyPermissionType()
                .NotesTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
#End Region

        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            Me.Refresh()
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso SCREENDATA.IsValid) Then
                    _dataBinder.RefreshControls()
                End If
                IsContentShowing = True
                _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)
                _businessLogic.RefreshState()
                SelectInitialControl()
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
            If InitialControl Is Nothing Then
                SelectFirstControl()
            Else
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()
            Screen.SelectNextControl(Screen, True, True, True, True)
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class

End Namespace
