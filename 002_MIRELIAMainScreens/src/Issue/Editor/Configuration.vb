' Builds and drives the Issue editor dialog on top of the framework's base configuration.
' Initialise creates the Fields, DataBinder, BusinessLogic, Controller and View parts and sets the
' dialog's size and title. ShowScreen then clears cached screen data, calls Refresh, maps Enter
' and Escape to Save and Cancel, and loads initial values. Refresh reloads the controls when
' needed and asks BusinessLogic to recompute permissions and state. The parts reach one another
' through this object's properties, and focus handling goes late-bound through the dialog form.
Namespace Issue.Editor
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration

        Public Sub New()
            Me.IsInitialised = False
            ' By default a successful save closes the dialog rather than resetting it.
            IsCloseOnSave = True
            IsResetOnSave = False
        End Sub

        Public Property IsInitialised As Boolean
        Private _view As View
        Private _dataBinder As DataBinder
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

        Public Property SpawnParameters() As SpawnParameters
        Friend Property IsCloseOnSave() As Boolean
        Friend Property IsResetOnSave() As Boolean
        ''' <summary>
        ''' Typed as Object, so the ActiveControl and SelectNextControl calls made on it are
        ''' resolved late-bound at run time.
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
                Return CType(Me._fields, Fields)
            End Get
        End Property
        Friend ReadOnly Property IsCancelButtonActive() As Boolean
            Get
                ' Compares by name, so this depends on the Cancel control being named exactly
                ' CancelButton.
                If Me.Screen.ActiveControl.Name = "CancelButton" Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public Overrides Sub Initialise(ByVal spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            ' Expects this screen's own SpawnParameters type.
            Me.SpawnParameters = CType(spawnParameters, SpawnParameters)
            Me.IsInitialised = False
            ' Clears any earlier abort request, so a reused configuration starts without one.
            Me.ClearAbortAndClose()

            Me.DialogWidth = 620
            Me.DialogHeight = 284
            Me.ScreenTitle = "Add Issue"

            Try
                ' Each part is created only when absent, so calling Initialise again reuses the
                ' existing instances and their state.
                If _fields Is Nothing Then Me._fields = New Fields(Me)
                If _dataBinder Is Nothing Then Me._dataBinder = New DataBinder(Me)
                If _businessLogic Is Nothing Then Me._businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then Me._controller = New Controller(Me)
                If _view Is Nothing Then Me._view = New View(Me)
            Catch ex As Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ,
                                       ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(19, , ex)
            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
            With Me.Fields
                ' Applies the stored permission of each listed control. Cancel is not in this
                ' list; its permission comes from Main_RefreshControlPermissions.
                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Label.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .IssueTitleTextBox.ControlPermissions.ApplyPermissionType()
                .IssueTitleTextBox_Label.ControlPermissions.ApplyPermissionType()
                .MachineIDComboBox.ControlPermissions.ApplyPermissionType()
                .MachineIDComboBox_Label.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        End Sub

        Public Overrides Sub ShowScreen()
            ' Drops cached screen data, including the machine list, so that nothing from an
            ' earlier showing is reused.
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
            SCREENDATA.CacheItem = Nothing
            SCREENDATA.MachineIDComboBox_CACHEITEM = Nothing
            CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
            ' Runs while IsInitialised is still False, so Refresh reloads every control.
            ' IsInitialised becomes True only at the end, after the initial values are set.
            Refresh()
            ' The form's AcceptButton and CancelButton make Enter press Save and Escape press
            ' Cancel.
            Me.DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            Me.DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
            Me.DataBinder.SetControlInitialValues()
            Me.IsInitialised = True
        End Sub

        Public Overrides Sub Refresh()
            Try
                ' Controls are reloaded when the screen is not yet initialised, has unsaved
                ' changes, or has cached data that is no longer valid. Otherwise the displayed
                ' values are kept.
                If (Me.IsInitialised = False OrElse Me._dataBinder.IsDirty) OrElse Not SCREENDATA.IsValid() Then Me._dataBinder.RefreshControls()

                MyBase.IsContentShowing = True
                ' Permissions are recomputed before the state is refreshed, and focus is placed
                ' only after both.
                Me._businessLogic.Main_RefreshControlPermissions(CloudStreet.WinForms.Constants.UserInteractionType.Both)
                Me._businessLogic.RefreshState()
                Me.SelectInitialControl()

                ' Menu items are refreshed only when the shared APSV flag asks for it.
                If Common.Helpers.APSV.IsRefreshMenuCount Then MainForm.RefreshMenuItems()
            Catch ex As Common.Structures.ScreenDataException
                Me.SetAbortAndClose(ex.ErrorType, ex.Message, ,
                                       ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                Me.SetAbortAndClose(19, , ex)
            Finally
                If Me.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(Me)
                End If
            End Try
        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(ByVal key As System.Windows.Forms.KeyEventArgs)
            Me._businessLogic.KeyDown(key)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' Focuses the configured initial control if there is one; otherwise it selects the
            ' first tab stop.
            If Me.InitialControl IsNot Nothing Then
                Me.InitialControl.Focus()
                Me.InitialControl.Select()
            Else
                SelectFirstControl()
            End If
        End Sub
        Friend Sub SelectNextControl(ByVal currentControl As System.Windows.Forms.Control, ByVal isForward As Boolean)
            ' Moves among tab stops only, including nested controls, and wraps at either end.
            Me.Screen.SelectNextControl(ctl:=currentControl, forward:=isForward, tabStopOnly:=True, nested:=True, wrap:=True)
        End Sub
        Friend Sub SelectFirstControl()
            ' Starting from the form itself selects its first tab stop. If that is a
            ' NonMaskedTextBox, its text selection is reset.
            Me.Screen.SelectNextControl(ctl:=Me.Screen, forward:=True, tabStopOnly:=True, nested:=True, wrap:=True)
            If TypeOf Me.Screen.ActiveControl Is CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox Then DirectCast(Me.Screen.ActiveControl, CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox).ResetSelection()
        End Sub
    End Class
    ''' <summary>
    ''' Holds the Add and Edit flags that BusinessLogic.GetState computes from whether an IssueID
    ''' exists.
    ''' </summary>
    Public Structure State
        Public ReadOnly Property Add() As Boolean
        Public ReadOnly Property Edit() As Boolean
        Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
            Me.Add = Add
            Me.Edit = Edit
        End Sub
    End Structure

End Namespace
