Imports MIRELIA.Common.Structures

Namespace Login_Full.Editor

    ''' <summary>
    ''' The login dialog: user name and password for the program's database. Log In connects as
    ''' the user's account; the dialog closes with OK once the user is in.
    ''' </summary>
    Public Class Configuration
        Inherits CloudStreet.WinForms.Base.Configuration
        'Members
        Private _view As View
        Private _businessLogic As BusinessLogic
        Private _controller As Controller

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

        Friend ReadOnly Property Fields() As Fields
            Get
                Return CType(_fields, Fields)
            End Get
        End Property

        'Methods
        Public Overrides Sub Initialise(spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters)
            ClearAbortAndClose()

            ' The main window is not shown yet, so the dialog centres on the screen.
            DialogForm.StartPosition = FormStartPosition.CenterScreen
            DialogWidth = 420
            DialogHeight = 250
            ScreenTitle = MIRELIA.Common.Helpers.APSV.AppDisplayName

            Try
                ' Controller must come after Fields and BusinessLogic because its constructor wires
                ' their events.
                If _fields Is Nothing Then _fields = New Fields(Me)
                If _businessLogic Is Nothing Then _businessLogic = New BusinessLogic(Me)
                If _controller Is Nothing Then _controller = New Controller(Me)
                If _view Is Nothing Then _view = New View(Me)
            Catch ex As Exception
                SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
            Finally
                If IsAbortAndClose Then MainForm.ScreenCriticalError(Me)
            End Try
        End Sub

        Public Overrides Sub ApplyInitialPermissions()
        End Sub

        Public Overrides Sub ShowScreen()
            ' Enter logs in and Escape cancels through the form's accept and cancel buttons.
            DialogForm.AcceptButton = Fields.MainSaveButton.ButtonControl
            DialogForm.CancelButton = Fields.MainCancelButton.ButtonControl
            Me.Refresh()
        End Sub

        Public Overrides Sub Refresh()
            IsContentShowing = True
            SelectInitialControl()
        End Sub

        Public Overrides Function GetScreenView() As CloudStreet.WinForms.Layout.Panels.LayoutPanel
            Return _view.CreateScreen()
        End Function

        Public Overrides Sub KeyDown(key As KeyEventArgs)
        End Sub

        Public Overrides Sub SelectInitialControl()
            ' The focus goes to the first empty box: the tab stop after its label.
            Dim label As Control = If(Fields.UserNameTextBox.Value Is Nothing, Fields.UserNameTextBox_Label, Fields.PasswordTextBox_Label)
            Screen.SelectNextControl(label, True, True, True, True)
        End Sub

    End Class

End Namespace
