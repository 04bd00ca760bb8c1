Namespace MachineControlSystem_Merge.Editor
''' <summary>
''' Owns the merge screen's Fields, DataBinder, BusinessLogic, Controller and View, and drives the
''' screen through Initialise, ShowScreen and Refresh.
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

    ''' <summary>
    ''' Declared with no type, so it returns Object and every call made through Screen is
    ''' late-bound; the project relies on Option Strict being off for this.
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

    Friend ReadOnly Property Fields As Fields
        Get
            Return DirectCast(_fields, Fields)
        End Get
    End Property

    Friend ReadOnly Property IsCancelButtonActive As Boolean
        Get
            ' Matches the Name "CancelButton" given to the close button in Fields. If that name
            ' changes, this always returns False.
            Return Screen.ActiveControl.Name = "CancelButton"
        End Get
    End Property


    Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
        ' ***************************************************************************
        ' ***************************************************************************
        Me.SpawnParameters = DirectCast(spawnParameters, SpawnParameters)
        ' Cleared so that the first Refresh goes through RefreshControls. That call resets the
        ' controls and takes the record ID from the spawn parameters.
        Me.IsInitialised = False
        ' *********************************************************************
        MyBase.ClearAbortAndClose()
        ' *********************************************************************
        MyBase.DialogWidth = 620
        MyBase.DialogHeight = 255
        MyBase.ScreenTitle = "Merge Machine Control System"

        Try
            ' *********************************************************************
            ' AT THIS POINT THE SCREEN CAN BE ABORTED.
            ' *********************************************************************
            ' CREATE THE FIELDS, DATABINDER, BUSINESS LOGIC, CONTROLLER AND VIEW
            ' *********************************************************************
            ' TRIGGER THESE THROUGH TO THE CONTROLLER.CREATESCREEN METHOD
            ' *********************************************************************
            If _fields Is Nothing Then
                ' Fields must be created first, because the DataBinder, BusinessLogic and
                ' Controller read their controls through the configuration. The Is Nothing checks
                ' keep existing parts when the screen is initialised again.
                _fields = New Fields(Me)
            End If

            If _dataBinder Is Nothing Then
                _dataBinder = New DataBinder(Me)
            End If

            If _businessLogic Is Nothing Then
                _businessLogic = New BusinessLogic(Me)
            End If

            ' The Controller must follow Fields and BusinessLogic, because its constructor wires
            ' control events to BusinessLogic handlers. Reusing an existing Controller avoids
            ' adding the same handlers twice.
            If _controller Is Nothing Then
                _controller = New Controller(Me)
            End If

            If _view Is Nothing Then
                _view = New View(Me)
            End If

        Catch ex As Common.Structures.ScreenDataException
            ' *********************************************************************
            ' SCREEN DATA EXCEPTION ARISES WHEN ONE OF THE BUSINESSOBJECT OPERATIONS
            ' FAIL. IF THEY DO THEN SET THE ABORT AND CLOSE.
            ' *********************************************************************
            MyBase.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            ' Any other exception is passed as the exception object with error type 19, not as
            ' message text.
            MyBase.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' *********************************************************************
            ' IF A CRITICAL ERROR HAS OCCURRED THEN DISPLAY THE ERROR SCREEN AND CLOSE
            ' THE ERROR SCREEN. THIS WILL, IN TURN, CAUSE THIS SCREEN TO CLOSE. IN IS 
            ' ABORT AND CLOSE BE SET THEN CONTROL WILL BE RETURNED TO THE CALLER WHICH
            ' WILL PROCESS ANY POST INITIALISATION CUSTOM CODE.
            ' *********************************************************************      
            If MyBase.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try
    End Sub

    Public Overrides Sub ApplyInitialPermissions()
        ' *********************************************************************
        ' *********************************************************************
        ' HERE YOU CAN WRITE $ITEMCODE$ TO APPLY THE PERMISSIONS TO THE FIELDS OF THE SCREEN.
        ' *********************************************************************
        With Fields
            ' *********************************************************************
            ' SET THE INITIAL PERMISSIONS FOR EACH CONTROL ON THE FORM
            ' *********************************************************************
            .MachineControlSystemNameTextBox.ControlPermissions.ApplyPermissionType()
            .MachineControlSystemNameTextBox_Label.ControlPermissions.ApplyPermissionType()
            .NewMachineControlSystemIDComboBox.ControlPermissions.ApplyPermissionType()
            .NewMachineControlSystemIDComboBox_Label.ControlPermissions.ApplyPermissionType()
            ' MainCancelButton has no call here and no security group in Fields, so Close keeps
            ' the state it was created with.
            .MainSaveButton.ControlPermissions.ApplyPermissionType()
        End With
    End Sub

    Public Overrides Sub ShowScreen()
        ' ***************************************************************************
        ' ***************************************************************************
        ' *********************************************************************
        ' 1. Un-cache DataBind cached valued.
        ' *********************************************************************
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True

        ' With both cache items set to Nothing, SCREENDATA.IsValid returns False. The Refresh
        ' below then reloads the record and the combo list from the database, and IsInitialised is
        ' still False at that point, so the spawn ID is used.
        SCREENDATA.CacheItem = Nothing
        SCREENDATA.NewMachineControlSystemIDComboBox_CACHEITEM = Nothing

        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
        ' *********************************************************************
        ' Expose the bindings into the UI
        ' *********************************************************************
        Me.Refresh()
        ' *********************************************************************
        ' SET BUTTON ACCEPT AND CANCEL
        ' *********************************************************************
        Me.Screen.AcceptButton = Fields.MainSaveButton.ButtonControl
        ' Enter triggers Save and Esc triggers Close through the standard form Accept and Cancel
        ' buttons.
        Me.Screen.CancelButton = Fields.MainCancelButton.ButtonControl
        ' *********************************************************************
        ' 2. DATABIND THE INITIAL TEXT TO THE BOUND TEXTBOXES. THIS IS REQUIRED TO 
        ' DETERMINISE THE SAVE STATUS OF THE SCREEN IMMEDIATELY AFTER LOAD.
        ' *********************************************************************
        Me.DataBinder.SetControlInitialValues()
        ' *********************************************************************
        ' SET THE INITIALISED FLAG. THIS IS MANDATORY SO THAT NO PRE OR POST 
        ' EVENTS WILL RUN BEFORE THE INITIALISATION PROCESSING IS CONCLUDED.
        ' *********************************************************************
        Me.IsInitialised = True
    End Sub

    Public Overrides Sub Refresh()
        ' ***************************************************************************
        ' ***************************************************************************
        Try
            ' *********************************************************************
            If Not Me.IsInitialised OrElse _dataBinder.IsDirty OrElse Not SCREENDATA.IsValid() Then
                _dataBinder.RefreshControls()
            End If

            MyBase.IsContentShowing = True

            Me._businessLogic.Main_RefreshControlPermissions()

            Me.Fields.HeaderPanelSubTitleLabel.Caption = Me.DataBinder.GetScreenSubTitle()


            ' *********************************************************************
            _businessLogic.RefreshState()
            ' Focus is reset on every refresh, not only on first show.
            SelectInitialControl()
            ' *********************************************************************
            ' REFRESH THE MAIN APPLICATION MENU COUNTS
            ' *********************************************************************
            If MIRELIA.Common.Helpers.APSV.IsRefreshMenuCount Then
                MainForm.RefreshMenuItems()
            End If

        Catch ex As Common.Structures.ScreenDataException
            ' *********************************************************************
            ' SCREEN DATA EXCEPTION ARISES WHEN ONE OF THE BUSINESSOBJECT OPERATIONS
            ' FAIL. IF THEY DO THEN SET THE ABORT AND CLOSE.
            ' *********************************************************************
            MyBase.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            MyBase.SetAbortAndClose(19, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' *********************************************************************
            ' IF A CRITICAL ERROR HAS OCCURRED THEN DISPLAY THE ERROR SCREEN AND CLOSE
            ' THE ERROR SCREEN. THIS WILL, IN TURN, CAUSE THIS SCREEN TO CLOSE. IN IS 
            ' ABORT AND CLOSE BE SET THEN CONTROL WILL BE RETURNED TO THE CALLER WHICH
            ' WILL PROCESS ANY POST INITIALISATION CUSTOM CODE.
            ' *********************************************************************      
            If MyBase.IsAbortAndClose Then
                MainForm.ScreenCriticalError(Me)
            End If
        End Try

    End Sub

    Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
        ' ***************************************************************************
        ' ***************************************************************************
        Return Me._view.CreateScreen()
    End Function

    Public Overrides Sub KeyDown(key As System.Windows.Forms.KeyEventArgs)
        ' ***************************************************************************
        ' ***************************************************************************
        Me._businessLogic.KeyDown(key)
    End Sub

    Public Overrides Sub SelectInitialControl()
        ' ***************************************************************************
        ' ***************************************************************************
        If MyBase.InitialControl IsNot Nothing Then
            MyBase.InitialControl.Focus()
            MyBase.InitialControl.Select()
        Else
            SelectFirstControl()
        End If
    End Sub

    Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
        ' ***************************************************************************
        ' ***************************************************************************
        Me.Screen.SelectNextControl(currentControl, isForward, True, True, True)
    End Sub

    Friend Sub SelectFirstControl()
        ' ***************************************************************************
        ' ***************************************************************************
        Me.Screen.SelectNextControl(Me.Screen, True, True, True, True)

        ' A text box that receives focus this way has its text selection reset, so typing does not
        ' replace the whole value.
        If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then
            DirectCast(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End If
    End Sub

End Class

End Namespace
