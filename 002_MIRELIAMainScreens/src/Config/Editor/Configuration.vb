' Hosts the options dialog. Initialise builds the Fields, DataBinder, BusinessLogic, Controller
' and View helpers, each given this object so they share its state, and sets the dialog size and
' title. ShowScreen then clears the cached record and runs Refresh to load the control values.
' After that it maps the dialog's accept and cancel keys to the save and cancel buttons and sets
' IsInitialised. Refresh reloads controls only when needed, then has BusinessLogic apply
' permissions and state. Errors raised in Initialise or Refresh set the abort flag and are
' reported to MainForm as a critical screen error.
Imports MIRELIA.Common
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Settings

Namespace Config.Editor
    Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

        Private _view As View,
                _dataBinder As DataBinder,
                _businessLogic As BusinessLogic,
                _controller As Controller

        ''' <summary>
        ''' Returns the dialog form typed as Object, so members called through it, such as
        ''' ActiveControl and SelectNextControl, are bound at run time.
        ''' </summary>
        Friend ReadOnly Property Screen() As Object
            Get
                Return Me.DialogForm
            End Get
        End Property

#Region "Properties"
        ''' <summary>
        ''' Stays False until ShowScreen finishes; while it is False, RefreshControls clears every
        ''' field and takes the record ID from SpawnParameters.
        ''' </summary>
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False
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
        ''' True when the focused control's name is exactly "CancelButton", so this depends on the
        ''' cancel button control having that name.
        ''' </summary>
        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
#End Region
        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            ' Reset first so that, after a repeated Initialise, the next load starts from cleared
            ' fields.
            IsInitialised = False
            ' Clears any abort state left from an earlier run, so the check in Finally reflects
            ' only this call.
            ClearAbortAndClose()
            ' Evaluates to 920 wide by 603 high.
            DialogWidth = 1100 - 180
            DialogHeight = 749 - 146
            ScreenTitle = "MIRELIA Options"
            Try
                ' Creation order matters: Controller's constructor reads Fields and BusinessLogic
                ' to attach handlers, so both must exist first. The Nothing checks mean a repeated
                ' Initialise keeps the existing helpers and does not attach the handlers a second
                ' time.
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
            Catch ex1 As ScreenDataException
                SetAbortAndClose(ex1.ErrorType, ex1.Message, parameterText:=ex1.ParameterText, userErrorMessage:=ex1.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded as an unhandled screen error, with the exception
                ' attached.
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try

        End Sub
        ''' <summary>
        ''' Applies the permission setting of each input control, each of their labels and the save
        ''' button; the cancel button is not included.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields

                'INPUT CONTROLS
                .CompanyEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .CompanyEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CompanyFooterTextTextBox.ControlPermissions.ApplyPermissionType()
                .CompanyFooterTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CurrentDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
                .CurrentDateTimeDateTimePicker_Label.ControlPermissions.ApplyPermissionType()
                .OrderNumberPrefixTextBox.ControlPermissions.ApplyPermissionType()
                .OrderNumberPrefixTextBox_Label.ControlPermissions.ApplyPermissionType()
                .QuotePriceDetailsTextTextBox.ControlPermissions.ApplyPermissionType()
                .QuotePriceDetailsTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .QuoteResponsibilityTextTextBox.ControlPermissions.ApplyPermissionType()
                .QuoteResponsibilityTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .QuoteServiceExchangeTextTextBox.ControlPermissions.ApplyPermissionType()
                .QuoteServiceExchangeTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ReportAddressTextTextBox.ControlPermissions.ApplyPermissionType()
                .ReportAddressTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ReportContactTextTextBox.ControlPermissions.ApplyPermissionType()
                .ReportContactTextTextBox_Label.ControlPermissions.ApplyPermissionType()
                .ReportFileFolderTextBox.ControlPermissions.ApplyPermissionType()
                .ReportFileFolderTextBox_Label.ControlPermissions.ApplyPermissionType()
                .TestEmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .TestEmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()


                'SAVE & CANCEL BUTTONS
                .MainSaveButton.ControlPermissions.ApplyPermissionType()

            End With
        End Sub
        Public Overrides Sub ShowScreen()
            ' The cached record is cleared while events are suppressed, so no change handler
            ' fires; Refresh then sees IsInitialised as False and reloads everything.
            WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False
            Refresh() 'needed here so we can set the button default values (below)
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
            ' Must follow Refresh so that the initial value recorded is the one just loaded.
            DataBinder.SetControlInitialValues()
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            ' Controls are reloaded when the screen is not yet initialised, when IsDirty is True,
            ' or when the screen data is invalid. Example: initialised, IsDirty False and data
            ' valid gives Not(True AndAlso True) = False, so the displayed values are kept.
            Try
                'REFRESH SCREEN CONTENTS
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid Then _dataBinder.RefreshControls()
                IsContentShowing = True

                'REFRESH SCREEN CONTROLS STATE
                _businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)
                ' Permissions are applied before state is refreshed, and focus is set last, after
                ' both.
                _businessLogic.RefreshState()
                SelectInitialControl()

                'UPDATE MENU ITEM COUNT?
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()

            Catch ex1 As ScreenDataException
                SetAbortAndClose(ex1.ErrorType, ex1.Message, parameterText:=ex1.ParameterText, userErrorMessage:=ex1.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the layout from the View created in Initialise, so Initialise must run first.
        ''' </summary>
        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen
        End Function
        ''' <summary>
        ''' Key presses are passed unchanged to BusinessLogic.
        ''' </summary>
        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub
        ''' <summary>
        ''' Falls back to the first tab stop when no InitialControl is set; the chosen control gets
        ''' both Focus and Select.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If InitialControl IsNot Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub

        'USED BY CONTAINER CONTROLS
        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' With wrap True, moving past the last tab stop returns to the first; with nested
            ' True, controls inside containers are included.
            Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        Friend Sub SelectFirstControl()
            ' Starting from the form itself and moving forward selects the first tab-stop control
            ' in tab order.
            Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            ' A NonMaskedTextBox that gains focus here has its selection reset.
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                DirectCast(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub
    End Class
End Namespace
