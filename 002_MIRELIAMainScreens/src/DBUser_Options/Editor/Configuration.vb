' Sets up and drives the user options dialog, which edits the current user's own options.
' Initialise sizes and titles the dialog and creates Fields, DataBinder, BusinessLogic, Controller
' and View, each only if missing, all sharing this Configuration. ShowScreen then clears the
' SCREENDATA cache, refreshes, and fills the initial values before marking the screen initialised.
' Refresh reloads the controls only on the first show, when the binder is dirty, or when the cache
' is no longer valid; it always recomputes permissions, subtitle and state. An exception in
' Initialise or Refresh sets the abort flag, and the screen is then handed to the main form's
' critical-error handling.
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Constants
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports MIRELIA.Common

Namespace DBUser_Options.Editor
    ''' <summary>
    ''' Configuration for the user options dialog: the current user's own options.
    ''' </summary>
    Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

#Region "Members"
        ''' <summary>
        ''' Created lazily in Initialise and reused if Initialise runs again on the same
        ''' Configuration.
        ''' </summary>
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
#End Region 'Members


#Region "Constructor"
        Public Sub New()
            ' Stays False until ShowScreen finishes, so the first Refresh always reloads the
            ' controls.
            IsInitialised = False

            ' The dialog starts set to close, not reset, after a save.
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub 'New
#End Region 'Constructor


#Region "Properties - Public"
        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As ISpawnParameters

        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean
#End Region 'Properties - Public

#Region "Properties - Friend"
        ''' <summary>
        ''' Returned as Object, so members such as ActiveControl and SelectNextControl are resolved
        ''' by late binding at run time.
        ''' </summary>
        Friend ReadOnly Property Screen As Object
            Get
                Return DialogForm
            End Get
        End Property 'Screen

        Friend ReadOnly Property BusinessLogic As BusinessLogic
            Get
                Return _businessLogic
            End Get
        End Property 'BusinessLogic

        Friend ReadOnly Property DataBinder As DataBinder
            Get
                Return _dataBinder
            End Get
        End Property 'DataBinder

        Friend ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property 'Fields

        Friend ReadOnly Property IsCancelButtonActive As Boolean
            Get
                ' True only when the focused control is named exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
#End Region 'Properties - Friend


#Region "ICloudStreetPanel Implementation"
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            ' Reset here as well, so a reused Configuration reloads its controls on the next show.
            IsInitialised = False

            'Abort and Close
            ClearAbortAndClose()

            'Set the dialog height and width
            DialogWidth = 520
            DialogHeight = 220

            ScreenTitle = "User Options"

            ' Fields must exist before the others, and BusinessLogic before Controller, because
            ' Controller's constructor attaches Fields control events to BusinessLogic handlers.
            Try
                'Initialise the objects
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As ScreenDataException
                ' A ScreenDataException supplies its own error type and user message; any other
                ' exception is recorded as an unhandled screen exception.
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                ' Reports to the main form only when one of the catches set the abort flag.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub 'Initialise

        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .IsAutoCollapseFilterPanelCheckBox.ControlPermissions.ApplyPermissionType()
                .IsAutoCollapseFilterPanelCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With 'Fields
        End Sub 'ApplyInitialPermissions

        Public Overrides Sub ShowScreen()
            'Suppress DataBindings, Events and Validations.
            WFSV.IsSuppressEvents = True

            ' Clearing the cache item makes SCREENDATA.IsValid return False, so the Refresh below
            ' reloads the controls.
            SCREENDATA.CacheItem = Nothing

            'Resume DataBindings, Events and Validations, this must be done before PopulateControlBindings()
            WFSV.IsSuppressEvents = False

            'Refresh the screen.
            Refresh()

            'Set the default buttons.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            ' With these set, Enter triggers the save button and Escape triggers the cancel button
            ' anywhere on the dialog.
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            'Set the values only after the screen has been refreshed for the first time.
            _dataBinder.SetControlInitialValues()

            ' Set last, so the Refresh above still ran with IsInitialised False and reloaded.
            IsInitialised = True
        End Sub 'ShowScreen

        Public Overrides Sub Refresh()
            Try
                ' Example: after the first show, with a clean binder and a valid cache, the reload
                ' is skipped and only the permission, subtitle and state steps run.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()

                IsContentShowing = True

                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Both)

                Fields.HeaderPanelSubTitleLabel.Caption = _DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState()

                SelectInitialControl()

                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                ' The same abort path as in Initialise applies to any failure during a refresh.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub 'Refresh

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function 'GetScreenView

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub 'KeyDown

        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                ' Falls back to the first tab-stop control when no initial control has been set.
                SelectFirstControl()
            End If
        End Sub 'SelectInitialControl
#End Region 'ICloudStreetPanel Implementation


        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub 'SelectNextControl

        Friend Sub SelectFirstControl()
            ' Starting from the form itself with wrapping on, this selects the first tab-stop
            ' control in tab order, including controls inside nested containers.
            Screen.SelectNextControl(Screen, True, True, True, True)

            'If the active control is a TextBox, reset the Selection (highlight)
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End Sub 'SelectFirstControl
    End Class 'Configuration


End Namespace
