Imports System.Reflection
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Layout.Screens
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers

''' <summary>
''' The program's dialogs driven as a user drives them, under Xvfb: each step fills in the open
''' dialog's fields and clicks, and a message box the program shows is closed and its text kept.
''' </summary>
Partial Public Class ScreenTests

    ''' <summary>
    ''' The texts of message boxes closed during RunDialog, in the order they appeared; as xUnit
    ''' builds a new instance per test, each test starts with an empty list.
    ''' </summary>
    Private ReadOnly _messages As New List(Of String)
    ''' <summary>
    ''' The form whose OpenDialog opens every dialog these tests drive, also one per test.
    ''' </summary>
    Private ReadOnly _mainForm As New MIRELIA.Main.BaseForms.MainForm

    ''' <summary>
    ''' Opens the dialog modally and runs the steps in order against its fields, one per timer tick,
    ''' then returns the dialog's result; fails if the dialog closed before every step ran.
    ''' </summary>
    Private Function RunDialog(configurationType As Type, spawnParameters As CloudStreet.WinForms.Interfaces.ISpawnParameters,
                               ParamArray steps As Action(Of Object)()) As ScreenResult
        Dim stepIndex As Integer = 0
        Dim ticksAfterLastStep As Integer = 0
        ' Two timers: a step that shows a message box waits inside its own tick, and a timer's tick
        ' does not run again until the last one has returned.
        Using stepTimer As New Timer With {.Interval = 100}, messageTimer As New Timer With {.Interval = 100}
            AddHandler messageTimer.Tick,
                Sub()
                    ' Only a form whose type is named MessageBoxForm is treated as a message box;
                    ' other forms are left alone.
                    Dim messageBox = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(form) form.GetType().Name = "MessageBoxForm")
                    If messageBox Is Nothing Then Return
                    ' When _isAnsweringYes is set the box is answered Yes and its text is not
                    ' kept.
                    If _isAnsweringYes Then messageBox.DialogResult = DialogResult.Yes : Return
                    ' The text is read by reflection from the box's private msgbox_text field
                    ' before the box is closed.
                    _messages.Add(CStr(messageBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(messageBox)))
                    messageBox.Close()
                End Sub
            AddHandler stepTimer.Tick,
                Sub()
                    ' LastOrDefault takes the ScreenWindow of the last visible modal form, the
                    ' innermost open dialog.
                    Dim window = Application.OpenForms.Cast(Of Form)().Where(Function(form) form.Modal AndAlso form.Visible).SelectMany(Function(form) form.Controls.OfType(Of ScreenWindow)()).LastOrDefault()
                    If window Is Nothing Then Return
                    If stepIndex >= steps.Length Then
                        ' A dialog still open well after the last step has failed the test: close it.
                        ticksAfterLastStep += 1
                        ' 50 ticks at 100 ms is about five seconds after the last step.
                        If ticksAfterLastStep = 50 Then window.FindForm().Close()
                        Return
                    End If
                    ' The configuration is a non-public field of ScreenWindow, read by reflection
                    ' to reach its Fields object.
                    Dim configuration = GetType(ScreenWindow).GetField("Configuration", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window)
                    ' stepIndex moves on before the step runs, so the next tick, after this one
                    ' returns, takes the following step.
                    stepIndex += 1
                    ' Fields goes in as Object, so the steps reach its controls late-bound.
                    steps(stepIndex - 1)(configuration.Fields)
                End Sub
            stepTimer.Start()
            messageTimer.Start()
            ' OpenDialog blocks until the dialog closes; both timers tick on its message loop
            ' meanwhile.
            Dim result = _mainForm.OpenDialog(configurationType, spawnParameters)
            ' Fewer steps run than given means the dialog closed early.
            Assert.Equal(steps.Length, stepIndex)
            Return result
        End Using
    End Function

    <Fact>
    Public Sub Login_RefusesEmptyAndWrongPasswords_ThenLoadsTheUserAndPermissions()
        ' As Sub Main sets it from the program's settings.
        APSV.AppNamespace = System.Configuration.ConfigurationManager.AppSettings("AppNamespace")
        ' No spawn parameters; the three steps try an empty, a wrong and the right password in
        ' turn.
        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.Login_Full.Editor.Configuration), Nothing,
            Sub(fields)
                fields.UserNameTextBox.Value = TestDatabase.ADMIN_USERNAME
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub,
            Sub(fields)
                fields.PasswordTextBox.Value = "not the password"
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub,
            Sub(fields)
                fields.PasswordTextBox.Value = TestDatabase.ADMIN_PASSWORD
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, result.Result)
        ' Exactly two messages, one for each refused attempt.
        Assert.Equal(2, _messages.Count)
        Assert.Contains("user name and password", _messages(0))
        Assert.Contains("Login failed", _messages(1))
        Assert.Equal("Administrator", WFSV.CurrentUser.DisplayName)
        ' The administrator logs in with role 1.
        Assert.Equal(1, WFSV.CurrentUser.UserRoleID)
        Assert.Equal(PermissionType.Enabled, WFSV.CurrentUser.SecurityContext.GetPermissionType(MIRELIA.Common.DAL.Constants.SecurityGroup.ADMIN, True))
    End Sub

    <Fact>
    Public Sub PartEditor_ShowsTheServersValidation_ThenSavesThePart()
        TestDatabase.Open()
        Dim code = "S" & (Date.Now.Ticks Mod 100000000).ToString
        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.Part.Editor.Configuration), New MIRELIA.Main.Screens.Part.Editor.SpawnParameters With {.OrderTypeID = 1},
            Sub(fields)
                fields.PartCodeTextBox.Value = code
                ' A single space as the name, which the server refuses as a missing description.
                fields.PartNameTextBox.Value = " "
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub,
            Sub(fields)
                fields.PartNameTextBox.Value = "Tailstock quill " & code
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, result.Result)
        Assert.Contains(_messages, Function(message) message.Contains("Please enter a Part Description"))
        ' The code is unique to this run, so exactly one part should match; it is then deleted so
        ' the table is left as found.
        With APSV.DataLayer.Part_List.Get(DBSearchText:=code)
            Assert.Equal(1, .RowCount)
            Assert.Equal("Tailstock quill " & code, .Data.Rows(0).Field(Of String)(MIRELIA.Common.DAL.Silos.Part.Fields.PARTNAME))
            APSV.DataLayer.Part.Delete(.Data.Rows(0).Field(Of Integer?)(MIRELIA.Common.DAL.Silos.Part.Fields.PARTID))
        End With

        ' A part that is no longer there: the editor reports it and closes, and leaves the other
        ' screens' events running.
        RunDialog(GetType(MIRELIA.Main.Screens.Part.Editor.Configuration), New MIRELIA.Main.Screens.Part.Editor.SpawnParameters With {.PartID = 999999, .OrderTypeID = 1})
        ' The dialog above ran with no steps, so the editor closed on its own; events must not
        ' stay suppressed afterwards.
        Assert.False(WFSV.IsSuppressEvents)
    End Sub

End Class
