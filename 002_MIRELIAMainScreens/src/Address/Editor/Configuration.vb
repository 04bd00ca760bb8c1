' Configures the Address dialog, a 520 by 375 form titled Address, and applies the permissions of
' its text boxes, labels, Save button and postcode map button. Initialise creates the screen
' parts. ShowScreen clears the cached screen data, refreshes, makes Save and Cancel the dialog's
' Enter and Escape buttons and sets the controls' starting values. Refresh reloads the controls
' only when needed, then refreshes permissions and state. Errors in Initialise and Refresh set the
' abort-and-close state, which their Finally blocks report to the main form.
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Address.Editor

    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration
        'Members
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        'Properties
        Public Property IsInitialised As Boolean = False
        Public Property SpawnParameters As SpawnParameters
        Friend Property IsCloseOnSave As Boolean = True
        Friend Property IsResetOnSave As Boolean = False

        ''' <summary>
        ''' Declared without a type, so calls on it are late bound. It returns the dialog form
        ''' itself, so the focus searches below cover the whole dialog.
        ''' </summary>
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

        ''' <summary>
        ''' Casts the inherited _fields to this screen's Fields type each time it is read.
        ''' </summary>
        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                Return (Screen.ActiveControl.Name = "CancelButton")
            End Get
        End Property

        'Methods
        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            IsInitialised = False
            ' Clears any abort state left from an earlier run, so the Finally block reports only
            ' this call's failures.
            ClearAbortAndClose()

            DialogWidth = 520
            DialogHeight = 375
            ScreenTitle = "Address"

            Try
                ' Existing screen parts are kept when the screen is initialised again. Controller must
                ' come after Fields and BusinessLogic because its constructor wires their events.
                ' Creating it only once keeps handlers from being added twice.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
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
                .Address1TextBox.ControlPermissions.ApplyPermissionType()
                .Address1TextBox_Label.ControlPermissions.ApplyPermissionType()
                .Address2TextBox.ControlPermissions.ApplyPermissionType()
                .Address3TextBox.ControlPermissions.ApplyPermissionType()
                .TownTextBox.ControlPermissions.ApplyPermissionType()
                .TownTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CountyTextBox.ControlPermissions.ApplyPermissionType()
                .CountyTextBox_Label.ControlPermissions.ApplyPermissionType()
                .PostcodeTextBox.ControlPermissions.ApplyPermissionType()
                .PostcodeTextBox_Label.ControlPermissions.ApplyPermissionType()
                .CountryTextBox.ControlPermissions.ApplyPermissionType()
                .CountryTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .Main_ExtPostcodeMapButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub
#End Region

        Public Overrides Sub ShowScreen()
            WFSV.IsSuppressEvents = True
            ' Cleared with events suppressed. On the first show after Initialise, IsInitialised is
            ' still False, so the Refresh below reloads the controls whatever the cache holds.
            SCREENDATA.CacheItem = Nothing
            WFSV.IsSuppressEvents = False

            Me.Refresh()
            ' In WinForms, Enter on the dialog clicks the AcceptButton and Escape clicks the
            ' CancelButton, so these two lines map those keys to Save and Cancel.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            DataBinder.SetControlInitialValues()
            ' Set only after the first full refresh. From then on, Refresh keeps the current
            ' AddressID instead of taking it from the spawn parameters.
            IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded unless all three conditions hold: the screen is
                ' initialised, the binder is clean and the cached data is valid. For example, a
                ' Refresh right after ShowScreen with a clean binder and valid data skips the
                ' reload, but once the binder is dirty it reloads.
                If Not (IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso SCREENDATA.IsValid) Then
                    _dataBinder.RefreshControls()
                End If
                ' The dialog has no filter panel, so its content is always shown.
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
            ' Falls back to the first tab-stop control of the dialog when no initial control has
            ' been set.
            If InitialControl Is Nothing Then
                SelectFirstControl()
            Else
                InitialControl.Focus()
                InitialControl.Select()
            End If
        End Sub

        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Positional arguments: direction as given, tab-stop controls only, nested containers
            ' included, wrapping at the end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub

        Friend Sub SelectFirstControl()
            ' Starting from the form itself, the forward search lands on the first tab-stop
            ' control. If that control is a NonMaskedTextBox, its selection is then reset.
            Screen.SelectNextControl(Screen, True, True, True, True)
            If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
                CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
            End If
        End Sub

    End Class

End Namespace
