' Configures the timesheet entry dialog on top of the CloudStreet base screen. Initialise builds
' the fields, custom methods, data binder, business logic, controller and view, and reuses them on
' later calls. ShowScreen clears cached selections and loads the controls, and Refresh reloads
' data, permissions and state before setting focus. Controller reads Fields and BusinessLogic from
' this object, so both must exist before it is built. Errors in Initialise and Refresh set an
' abort flag that sends the screen to MainForm.ScreenCriticalError.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Constants
Imports MIRELIA.Common.Helpers

Namespace Timesheet.Editor
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

#Region " Member Variables "
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
        Private _customMethods As CustomMethods

#End Region
        ''' <summary>
        ''' By default the screen is flagged to close after a save rather than reset, and it counts
        ''' as not initialised until ShowScreen completes.
        ''' </summary>
        Public Sub New()
            Me.IsInitialised = False

            Me.IsCloseOnSave = True
            Me.IsResetOnSave = False

        End Sub


        Public Property IsInitialised As Boolean

        ''' <summary>
        ''' Replaced on every call to Initialise with whatever argument that call received.
        ''' </summary>
        Public Property SpawnParameters As MIRELIA.Main.Screens.Timesheet.Editor.SpawnParameters

        Friend Property CustomMethodResult As MIRELIA.Common.Structures.ICustomMethodResult

        Friend Property IsCloseOnSave As Boolean

        Friend Property IsResetOnSave As Boolean

#Region " Accessors "

        ''' <summary>
        ''' DialogForm comes back typed as Object, so ActiveControl and SelectNextControl used on it
        ''' below are resolved at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return Me.DialogForm
            End Get
        End Property


        Friend ReadOnly Property BusinessLogic() As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property


        Friend ReadOnly Property DataBinder() As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property


        Friend ReadOnly Property Fields() As Fields
            Get
                Return _fields
            End Get
        End Property


        ''' <summary>
        ''' True when the control that currently has focus on the dialog is named "CancelButton".
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return (Me.Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        Friend ReadOnly Property CustomMethods() As CustomMethods
            Get
                Return _customMethods
            End Get
        End Property

#End Region

#Region "ConfigurationBase Implementation"

        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)

            Me.SpawnParameters = spawnParameters

            ' IsInitialised drops back to False here so the Refresh inside ShowScreen reloads
            ' every control.
            Me.IsInitialised = False

            ' The abort flag is cleared first so the Finally block reacts only to a failure
            ' recorded during this call.
            Me.ClearAbortAndClose()
            Me.DialogWidth = 620
            Me.DialogHeight = 458
            Me.ScreenTitle = "Timesheet Entry"

            Try

                ' Each part is created only when missing, so a repeated Initialise keeps the same
                ' objects and does not attach the event handlers a second time.
                If _fields Is Nothing Then _fields = New Fields(Me)

                If _customMethods Is Nothing Then _customMethods = New CustomMethods(Me)

                If _dataBinder Is Nothing Then
                    _dataBinder = New DataBinder(Me)
                End If

                If _businessLogic Is Nothing Then
                    _businessLogic = New BusinessLogic(Me)
                End If

                ' Fields and BusinessLogic are already set at this point, which Controller needs
                ' because its constructor reads both to attach handlers.
                If _controller Is Nothing Then
                    _controller = New Controller(Me)
                End If

                If _view Is Nothing Then
                    _view = New View(Me)
                End If

                'CUSTOM: Instead of initial permissions, insert call to initialise here.
                _customMethods.Initialise()
                'ENDCUSTOM

            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                ' Screen data errors keep their own error type, parameter text and user message;
                ' any other exception is reported as an unhandled screen exception with the
                ' exception attached.
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                ' Runs whether or not an exception occurred, but acts only when SetAbortAndClose
                ' was called.
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub


        ''' <summary>
        ''' Each field and its label has its stored permission type applied in turn.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()

            With Me.Fields

                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .TimeInTimeTimePicker.ControlPermissions.ApplyPermissionType()
                .TimeInTimeTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .TimeOutTimeTimePicker.ControlPermissions.ApplyPermissionType()
                .TimeOutTimeTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .TimesheetDateDatePicker.ControlPermissions.ApplyPermissionType()
                .TimesheetDateDatePicker_Label.ControlPermissions.ApplyPermissionType()
                .TravelHoursTimeTimePicker.ControlPermissions.ApplyPermissionType()
                .TravelHoursTimeTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .WorkHoursTimeTimePicker.ControlPermissions.ApplyPermissionType()
                .WorkHoursTimeTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .MachineIDComboBox.ControlPermissions.ApplyPermissionType()
                .MachineIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .JobIDComboBox.ControlPermissions.ApplyPermissionType()
                .JobIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .EngineerUIDComboBox.ControlPermissions.ApplyPermissionType()
                .EngineerUIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With

        End Sub


        Public Overrides Sub ShowScreen()
            ' Events are suppressed while the cached record and combo box selections are cleared,
            ' so clearing them does not fire the screen's change handlers.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.MachineIDComboBox_CACHEITEM = Nothing
            SCREENDATA.JobIDComboBox_CACHEITEM = Nothing
            SCREENDATA.EngineerUIDComboBox_CACHEITEM = Nothing
            WFSV.IsSuppressEvents = False
            ' Refresh runs while IsInitialised is still False, so the controls are always reloaded
            ' here.
            Me.Refresh()

            ' Setting AcceptButton and CancelButton makes Enter press Save and Escape press Cancel
            ' on the dialog form.
            CType(Me.DialogForm, Form).AcceptButton = Me.Fields.MainSaveButton.ButtonControl
            CType(Me.DialogForm, Form).CancelButton = Me.Fields.MainCancelButton.ButtonControl

            Me.DataBinder.SetControlInitialValues()

            ' Set last, so later Refresh calls reload controls only when the binder is dirty or
            ' the screen data is invalid.
            Me.IsInitialised = True
        End Sub


        Public Overrides Sub Refresh()
            Try
                'Show the screen if it hasn't been shown before or if the screen is currently configured for a different cacheItem and new data is required.
                If Not (Me.IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then
                    ' The test reduces to: not initialised, or binder dirty, or data invalid. For
                    ' example, initialised with a clean binder and valid data gives Not (True
                    ' AndAlso True) = False and Not True = False, so the reload is skipped.
                    _dataBinder.RefreshControls()
                End If

                Me.IsContentShowing = True

                'Update control permissions based on the current screen state and screen data. 
                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Both, Nothing)

                'Set the screen state indicators based on the current screen data.
                _businessLogic.RefreshState()

                'Focus on either an empty control, if one is found, otherwise on the specified default control.
                Me.SelectInitialControl()

                ' Menu items are rebuilt only when the application setting asks for menu counts to
                ' be refreshed.
                If APSV.IsRefreshMenuCount Then
                    MainForm.RefreshMenuItems()
                End If

            Catch ex As MIRELIA.Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex)
            Finally
                If Me.IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub


        ''' <summary>
        ''' Requires Initialise to have run, because _view is created only there.
        ''' </summary>
        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel

            Return _view.CreateScreen()

        End Function


        ''' <summary>
        ''' All key handling is passed to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub


        ''' <summary>
        ''' Falls back to the first tab-stop control when no initial control has been set.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                Me.SelectFirstControl()
            End If
        End Sub


        Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)

            ' Moves along the tab order through nested containers, wrapping from the last control
            ' back to the first.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)

        End Sub


        Friend Sub SelectFirstControl()
            ' Starting from the screen itself selects the first tab-stop control on it.
            Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)

            ' Only a NonMaskedTextBox gets its selection reset; other control types are left just
            ' as focused.
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

#End Region

    End Class
End Namespace
