' Runs a modal editor for one user record and ties together the objects that make it work.
' Initialise builds Fields, DataBinder, BusinessLogic, Controller and View, each handed this
' configuration so they can reach one another through its Friend properties. ShowScreen clears
' cached screen data, calls Refresh for the first load, sets the Enter and Escape buttons, then
' marks the screen initialised. Refresh reloads controls through the DataBinder only when needed,
' then reapplies permissions, subtitle, state and focus. Errors in Initialise or Refresh become an
' abort-and-close that is reported to MainForm.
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

Namespace DBUser.Editor
    ''' <summary>
    ''' Shared hub for the editor: the other editor classes hold a reference to it.
    ''' </summary>
    Public Class Configuration : Inherits CloudStreet.WinForms.Base.Configuration

#Region "Members"
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller
#End Region 'Members


#Region "Constructor"
        Public Sub New()
            ' Stays False until ShowScreen finishes, so the first Refresh always reloads controls
            ' and the DataBinder resets every field before loading.
            IsInitialised = False

            ' Default save behaviour flags for this screen.
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub 'New
#End Region 'Constructor


#Region "Properties - Public"
        Public Property IsInitialised As Boolean
        Public Property SpawnParameters As SpawnParameters

        Friend Property IsCloseOnSave As Boolean
        Friend Property IsResetOnSave As Boolean
#End Region 'Properties - Public

#Region "Properties - Friend"
        ''' <summary>
        ''' Typed as Object, so calls made through it, such as ActiveControl and SelectNextControl,
        ''' are resolved at run time.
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
                ' True only when the focused control's Name is exactly "CancelButton".
                Return Screen.ActiveControl.Name = "CancelButton"
            End Get
        End Property
#End Region 'Properties - Friend


#Region "ICloudStreetPanel Implementation"
        ''' <summary>
        ''' Can run more than once: the flag and abort state are reset each time, and the helper
        ''' objects are created only if they do not exist yet.
        ''' </summary>
        Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
            Me.SpawnParameters = spawnParameters
            IsInitialised = False

            'Abort and Close
            ClearAbortAndClose()

            'Set the dialog height and width
            DialogWidth = 620
            ' Fixed dialog size in pixels: 620 wide, 487 high.
            DialogHeight = 487

            ScreenTitle = "User"

            ' Order matters: Controller's constructor hooks events on Fields and BusinessLogic, so
            ' both must already exist. Because of the Is Nothing guards, a second Initialise
            ' reuses the existing objects rather than adding a second set of handlers.
            Try
                'Initialise the objects
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As ScreenDataException
                ' Data-layer failures carry their own error type and user message through to the
                ' abort.
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                ' Any other exception is recorded as an unhandled screen exception, with the
                ' exception attached.
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                ' Runs whether or not an exception occurred. Because ClearAbortAndClose ran first,
                ' only a failure from this call triggers the critical error.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me, Nothing)
            End Try
        End Sub 'Initialise

        ''' <summary>
        ''' Applies configured permissions to each editable control and its label, and to the save
        ''' and delete buttons.
        ''' </summary>
        Public Overrides Sub ApplyInitialPermissions()
            With Fields
                .DisplayNameTextBox.ControlPermissions.ApplyPermissionType()
                .DisplayNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .EmailAddressTextBox.ControlPermissions.ApplyPermissionType()
                .EmailAddressTextBox_Label.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox.ControlPermissions.ApplyPermissionType()
                .IsActiveCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsEngineerCheckBox.ControlPermissions.ApplyPermissionType()
                .IsEngineerCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .IsRelationshipContactCheckBox.ControlPermissions.ApplyPermissionType()
                .IsRelationshipContactCheckBox_Label.ControlPermissions.ApplyPermissionType()
                .OfficePhoneTextBox.ControlPermissions.ApplyPermissionType()
                .OfficePhoneTextBox_Label.ControlPermissions.ApplyPermissionType()
                .RegionIDComboBox.ControlPermissions.ApplyPermissionType()
                .RegionIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .UserInitialsTextBox.ControlPermissions.ApplyPermissionType()
                .UserInitialsTextBox_Label.ControlPermissions.ApplyPermissionType()
                .UserNameTextBox.ControlPermissions.ApplyPermissionType()
                .UserNameTextBox_Label.ControlPermissions.ApplyPermissionType()
                .UserRoleIDComboBox.ControlPermissions.ApplyPermissionType()
                .UserRoleIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
            End With 'Fields
        End Sub 'ApplyInitialPermissions

        Public Overrides Sub ShowScreen()
            'Suppress DataBindings, Events and Validations.
            WFSV.IsSuppressEvents = True

            ' Drops cached record and combo list data so nothing from an earlier showing is
            ' reused.
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.RegionIDComboBox_CACHEITEM = Nothing
            SCREENDATA.UserRoleIDComboBox_CACHEITEM = Nothing

            'Resume DataBindings, Events and Validations, this must be done before PopulateControlBindings()
            WFSV.IsSuppressEvents = False

            'Refresh the screen.
            Refresh()

            'Set the default buttons.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            ' Standard WinForms behaviour: Enter clicks save and Escape clicks cancel.
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

            'Set the values only after the screen has been refreshed for the first time.
            _dataBinder.SetControlInitialValues()

            ' From here on, Refresh reloads controls only when the DataBinder is dirty or the
            ' screen data is invalid.
            IsInitialised = True
        End Sub 'ShowScreen

        Public Overrides Sub Refresh()
            Try
                ' Example: a later Refresh with clean, valid data skips RefreshControls and keeps
                ' what the controls currently show. The first call, dirty data or invalid screen
                ' data all force a reload.
                If Not IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then _dataBinder.RefreshControls()

                IsContentShowing = True

                _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Both)

                ' The subtitle is the display name currently in the text box.
                Fields.HeaderPanelSubTitleLabel.Caption = _DataBinder.GetScreenSubTitle()

                _businessLogic.RefreshState()

                SelectInitialControl()

                ' The application setting decides whether menu item counts are refreshed too.
                If APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As ScreenDataException
                SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
            Finally
                ' Unlike Initialise, only the screen is passed to the critical error call.
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub 'Refresh

        Public Overrides Function GetScreenView() As LayoutPanel
            Return _view.CreateScreen()
        End Function 'GetScreenView

        Public Overrides Sub KeyDown(key As KeyEventArgs)
            _businessLogic.KeyDown(key)
        End Sub 'KeyDown

        ''' <summary>
        ''' Focuses InitialControl when one is set. Otherwise it falls back to the first tab stop.
        ''' </summary>
        Public Overrides Sub SelectInitialControl()
            If Not InitialControl Is Nothing Then
                InitialControl.Focus()
                InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub 'SelectInitialControl
#End Region 'ICloudStreetPanel Implementation


        Friend Sub SelectNextControl(currentControl As Control, isForward As Boolean)
            ' Follows tab order and includes only tab stops and nested controls, wrapping at the
            ' end.
            Screen.SelectNextControl(currentControl, isForward, True, True, True)
        End Sub 'SelectNextControl

        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop.
            Screen.SelectNextControl(Screen, True, True, True, True)

            'If the active control is a TextBox, reset the Selection (highlight)
            If TypeOf Screen.ActiveControl Is NonMaskedTextBox Then DirectCast(Screen.ActiveControl, NonMaskedTextBox).ResetSelection()
        End Sub 'SelectFirstControl
    End Class 'Configuration


    ''' <summary>
    ''' Immutable pair of Add and Edit flags, set only through the constructor.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add As Boolean
        Public ReadOnly Property Edit As Boolean

        Public Sub New(Add As Boolean, Edit As Boolean)
            ' Assigns the backing fields because the auto-properties are ReadOnly.
            _Add = Add
            _Edit = Edit
        End Sub 'New
    End Structure 'State

End Namespace 'MIRELIA.Main.Screens.DBUser.Editor
