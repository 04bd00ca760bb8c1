Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace ErrorLog.Editor

    ''' <summary>
    ''' Screen configuration for one error log entry, opened from the error log list.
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
            ScreenTitle = "Error Log Entry"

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
                .ErrorDateTimeTextBox.ControlPermissions.ApplyPermissionType()
                .ErrorDateTimeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ErrorTypeNameTextBox.ControlPermissions.ApplyPermissionType()
                .ErrorTypeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .EventNameTextBox.ControlPermissions.ApplyPermissionType()
                .EventNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .LoginNameTextBox.ControlPermissions.ApplyPermissionType()
                .LoginNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MachineNameTextBox.ControlPermissions.ApplyPermissionType()
                .MachineNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ErrorNumberTextBox.ControlPermissions.ApplyPermissionType()
                .ErrorNumberTextBox_Label.ControlPermissions.ApplyPermissionType()
                .UserErrorMessageTextBox.ControlPermissions.ApplyPermissionType()
                .UserErrorMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ErrorMessageTextBox.ControlPermissions.ApplyPermissionType()
                .ErrorMessageTextBox_Label.ControlPermissions.ApplyPermissionType()
                .DetailsTextBox.ControlPermissions.ApplyPermissionType()
                .DetailsTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ParameterTextTextBox.ControlPermissions.ApplyPermissionType()
                .ParameterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ExceptionTextTextBox.ControlPermissions.ApplyPermissionType()
                .ExceptionTextTextBox_Label.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
#End Region

        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            Me.Refresh()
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
