' Runs the Merge Machine Range dialog and owns its component objects. Initialise builds Fields,
' DataBinder, BusinessLogic, Controller and View, passing itself to each so they reach one another
' through its properties. ShowScreen clears the shared SCREENDATA caches, refreshes, maps Enter
' and Escape to Save and Close, and then marks the screen initialised. Refresh reloads controls
' only when needed, then updates permissions, subtitle, state and focus. A failure in Initialise
' or Refresh goes through SetAbortAndClose and is reported to the main form.
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace MachineRange_Merge.Editor
Public Class Configuration
    Inherits CloudStreet.WinForms.Base.Configuration

    ''' <summary>
    ''' These components are created in Initialise only when they are Nothing, so a later Initialise
    ''' reuses the existing objects.
    ''' </summary>
    Private _view As View
    Private _dataBinder As DataBinder
    Private _businessLogic As BusinessLogic
    Private _controller As Controller

    ''' <summary>
    ''' Stays False until the end of ShowScreen. Refresh and DataBinder.RefreshControls read it to
    ''' decide whether controls are reset from SpawnParameters.
    ''' </summary>
    Public Property IsInitialised As Boolean = False
    Public Property SpawnParameters As SpawnParameters
    Friend Property IsCloseOnSave As Boolean = True
    Friend Property IsResetOnSave As Boolean = False

#Region " Properties "

    ''' <summary>
    ''' Typed as Object, so ActiveControl and SelectNextControl are resolved at run time on
    ''' DialogForm.
    ''' </summary>
    Friend ReadOnly Property Screen As Object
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

    Friend ReadOnly Property Fields As Fields
        Get
            Return CType(_fields, Fields)
        End Get
    End Property

    ''' <summary>
    ''' Compares against the Name given to the Close button in Fields.
    ''' </summary>
    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property

#End Region

#Region " Overrides "

    Public Overrides Sub Initialise(spawnParameters As ISpawnParameters)
        Me.SpawnParameters = CType(spawnParameters, SpawnParameters)

        ' Both flags are reset first, so the Finally check only sees an abort raised by this call.
        IsInitialised = False
        ClearAbortAndClose()

        DialogWidth = 620
        DialogHeight = 255
        ScreenTitle = "Merge Machine Range"

        Try

            'Build Components
            If _fields Is Nothing Then _fields = New Fields(Me)
            ' Order matters: the Controller attaches handlers to Fields and BusinessLogic members,
            ' so both must exist before it is built.
            If _dataBinder Is Nothing Then _dataBinder = New DataBinder(Me)
            If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
            If _controller Is Nothing Then _controller = New Controller(Me)
            If _view Is Nothing Then _view = New View(Me)
        Catch ex As ScreenDataException
            ' A ScreenDataException supplies its own error type and user message. Any other
            ' exception is recorded as an unhandled screen error.
            SetAbortAndClose(ex.ErrorType, ex.Message,, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException,, ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try

    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        With Fields
            .MachineRangeNameTextBox.ControlPermissions.ApplyPermissionType()
            .MachineRangeNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NewMachineRangeIDComboBox.ControlPermissions.ApplyPermissionType()
            .NewMachineRangeIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' Events are suppressed while the caches are cleared. A Nothing CacheItem makes
        ' SCREENDATA.IsValid return False, so the Refresh below always reloads.
        WFSV.IsSuppressEvents = True
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.NewMachineRangeIDComboBox_CACHEITEM = Nothing
        WFSV.IsSuppressEvents = False

        Refresh()

        DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
        DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl

        DataBinder.SetControlInitialValues()
        ' Set only after Refresh. During that first Refresh, RefreshControls therefore clears the
        ' controls and takes MachineRangeID from SpawnParameters.
        IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        Try
            ' Controls are skipped only when the screen is initialised, unedited and its caches
            ' are still valid. On first show IsInitialised is False, so they reload. IsValid can
            ' also set an expired cache item to Nothing as it checks.
            If Not (IsInitialised AndAlso Not _dataBinder.IsDirty AndAlso SCREENDATA.IsValid) Then
                _dataBinder.RefreshControls()
            End If

            IsContentShowing = True

            _businessLogic.Main_RefreshControlPermissions(UserInteractionType.Both, Nothing)
            ' The subtitle shows the name of the range that will be deleted.
            Fields.HeaderPanelSubTitleLabel.Caption = DataBinder.GetScreenSubTitle()
            _businessLogic.RefreshState()
            SelectInitialControl()

            If APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As ScreenDataException
            SetAbortAndClose(ex.ErrorType, ex.Message,, ex.ParameterText, ex.UserErrorMessage)
        Catch ex As Exception
            SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException,, ex)
        Finally
            If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
        End Try
    End Sub

    Public Overrides Function GetScreenView() As LayoutPanel
        Return _view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As KeyEventArgs)
        _businessLogic.KeyDown(key)
    End Sub

    ''' <summary>
    ''' With no InitialControl set, focus goes to the first tab stop.
    ''' </summary>
    Public Overrides Sub SelectInitialControl()
        If InitialControl IsNot Nothing Then
            InitialControl.Focus()
            InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    ''' <summary>
    ''' With wrap True, moving forward past the last tab stop returns to the first one.
    ''' </summary>
    Friend Sub SelectNextControl(currentControl As System.Windows.Forms.Control, isForward As Boolean)
        Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
    End Sub

    Friend Sub SelectFirstControl()
        Screen.SelectNextControl(ctl:=Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
        ' Called after moving to the first tab stop, so the text box's selection is reset when it
        ' receives focus.
        If TypeOf Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            CType(Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

#End Region

End Class
End Namespace
