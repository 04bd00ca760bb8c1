Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports System.Reflection
Imports System.Windows.Forms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Settings

''' <summary>The Data Admin catalogues' rules, through their silos and the database.</summary>
Public Class DataAdminTests

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test starts with the test database
    ''' opened.
    ''' </summary>
    Public Sub New()
        TestDatabase.Open()
    End Sub

    Friend Shared Function NewName(prefix As String) As String
        ' The tick count mod 100,000,000 keeps up to eight digits. For example, ticks ending in
        ' 123456789 give "Control 23456789". This keeps names apart across runs, though two calls
        ' in the same tick would return the same name.
        Return prefix & " " & (Date.Now.Ticks Mod 100000000).ToString
    End Function

    <Fact>
    Public Sub MachineControlSystem_MergeIntoItself_IsRefused()
        Dim id As Integer? = APSV.DataLayer.MachineControlSystem.Save(True, Nothing, NewName("Control")).ReturnValue
        ' Merging a control system into itself is refused as a SQL validation error, and the
        ' record is left in place.
        Dim merge = APSV.DataLayer.MachineControlSystem_MergeDuplicate.Execute(id, id)
        Assert.False(merge.Success)
        Assert.Equal(Enums.ErrorType.SQLValidation, merge.ErrorType)
        Assert.False(APSV.DataLayer.MachineControlSystem.Get(False, id).IsEmpty)
    End Sub

End Class

''' <summary>The Data Admin grid editors and merges driven as a user drives them, under Xvfb.</summary>
Partial Public Class ScreenTests

    ''' <summary>Opens a list screen as its menu option does (e.g. "Region_List") and gives its fields.</summary>
    Private Function OpenList(optionName As String) As Object
        If WFSV.CurrentUser Is Nothing Then
            ' Signed in as the program's start signs in (the screens show the user and follow the role's permissions).
            APSV.AppNamespace = System.Configuration.ConfigurationManager.AppSettings("AppNamespace")
            Assert.Null(MIRELIA.Main.Program.LogIn(TestDatabase.ADMIN_USERNAME, TestDatabase.ADMIN_PASSWORD))
        End If
        ' MenuOption_Click is private, so it is invoked by reflection with the option name as the
        ' second argument, just as a menu click passes it.
        GetType(MIRELIA.Main.BaseForms.MainForm).GetMethod("MenuOption_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_mainForm, {Nothing, optionName})
        ' The opened screen is held in the main form's private _activeWindow. Its private
        ' Configuration supplies the Fields object, which is returned late-bound.
        Dim window = GetType(BaseMainForm).GetField("_activeWindow", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(_mainForm)
        Return GetType(ScreenWindow).GetField("Configuration", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window).Fields
    End Function

    ''' <summary>Clicks the list's Save, closing (and keeping) any message box it shows.</summary>
    Private Sub SaveList(fields As Object)
        ' A WinForms timer ticks every 100 ms on the UI thread while the Save's message box runs
        ' its modal loop. It finds the box and closes it; without the timer the modal box would
        ' block the test.
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    Dim messageBox = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(form) form.GetType().Name = "MessageBoxForm")
                    If messageBox Is Nothing Then Return
                    ' The box's text is read from its private field and kept in _messages for the
                    ' tests' asserts.
                    _messages.Add(CStr(messageBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(messageBox)))
                    messageBox.Close()
                End Sub
            timer.Start()
            ' The main window is not shown (its menus need a signed-in user), so the click is raised as the button raises it.
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(fields.GridSaveButton.ButtonControl, {EventArgs.Empty})
        End Using
    End Sub

    Private Shared Function GridView(fields As Object) As DataGridView
        ' Late binding reaches the list's Grid field, which wraps exactly one DataGridView.
        Return DirectCast(fields.Grid, Control).Controls.OfType(Of DataGridView)().Single()
    End Function

    ''' <summary>Types text into a cell as a user does: in the cell's editor, taken when the edit ends.</summary>
    Private Shared Sub TypeInto(cell As DataGridViewCell, text As String)
        cell.DataGridView.CurrentCell = cell
        ' BeginEdit(True) selects the cell's whole content, so the typed text replaces it, and
        ' EndEdit commits the text to the bound row.
        cell.DataGridView.BeginEdit(True)
        cell.DataGridView.EditingControl.Text = text
        cell.DataGridView.EndEdit()
    End Sub

    ''' <summary>Clicks the X of the row where column holds value.</summary>
    Private Shared Sub ClickDelete(view As DataGridView, column As String, value As Object)
        ' The row is found by the value in the given column, and that cell becomes current, so
        ' CurrentRow is that row.
        view.CurrentCell = view.Rows.Cast(Of DataGridViewRow)().Single(Function(r) Equals(r.Cells(column).Value, value)).Cells(column)
        ' Raising CellContentClick on the GRID_DELETEBUTTON column of the current row does what a
        ' click on its X does.
        GetType(DataGridView).GetMethod("OnCellContentClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view, {New DataGridViewCellEventArgs(view.Columns("GRID_DELETEBUTTON").Index, view.CurrentRow.Index)})
    End Sub

    <Fact>
    Public Sub DataAdminGrids_SaveAddedChangedAndDeletedRows()
        TestDatabase.Open()
        ' Machine models need a range, so a range is made here and set on their new rows.
        Dim range As Integer? = APSV.DataLayer.MachineRange.Save(True, Nothing, DataAdminTests.NewName("Range")).ReturnValue
        ' Each editor: its screen, table, name column, and the column a new row also needs.
        Dim editors = {("MachineControlSystem_List", "MachineControlSystem", "MachineControlSystemName", CStr(Nothing)),
                       ("MachineRange_List", "MachineRange", "MachineRangeName", CStr(Nothing)),
                       ("MachineModel_List", "MachineModel", "MachineModelNumber", "MACHINERANGEID"),
                       ("DeliveryOption_List", "DeliveryOption", "DeliveryOptionName", CStr(Nothing)),
                       ("Region_List", "Region", "RegionName", CStr(Nothing)),
                       ("Title_List", "Title", "TitleName", CStr(Nothing))}
        For Each editor In editors
            ' The tag has up to five digits from the ticks. The column name is upper-cased because
            ' the grid's columns are addressed in upper case here.
            Dim tag = (Date.Now.Ticks Mod 100000).ToString, column = editor.Item3.ToUpperInvariant()
            Dim fields = OpenList(editor.Item1), view = GridView(fields)
            For Each name In {"One " & tag, "Two " & tag}
                ' Typing on the empty line at the foot of the grid adds a row.
                Dim newRow = view.Rows(view.Rows.Count - 1)
                ' The range and the active flag are set before the name is typed, so the row is
                ' complete when the name's edit commits it.
                If editor.Item4 IsNot Nothing Then newRow.Cells(editor.Item4).Value = range
                newRow.Cells("ISACTIVE").Value = True
                TypeInto(newRow.Cells(column), name)
            Next
            ' The first Save inserts both rows, and the grid view is fetched again afterward
            ' instead of being reused.
            SaveList(fields)
            view = GridView(fields)
            ' The first row is renamed and the second is marked for deletion, and both changes go
            ' out in one Save.
            TypeInto(view.Rows.Cast(Of DataGridViewRow)().Single(Function(r) Equals(r.Cells(column).Value, "One " & tag)).Cells(column), "One " & tag & " changed")
            ClickDelete(view, column, "Two " & tag)
            SaveList(fields)
            ' GROUP_CONCAT joins every name that holds the tag, so a surviving second row or an
            ' unchanged first row would alter the string.
            Assert.Equal("One " & tag & " changed", TestDatabase.RunAsAdministrator($"SELECT GROUP_CONCAT({editor.Item3}) FROM {editor.Item2} WHERE {editor.Item3} LIKE '% {tag}%'"))
            ' Grid.IsDirty is false after the second Save, so the grid kept no unsaved edits.
            Assert.False(CBool(fields.Grid.IsDirty))
        Next
        ' No editor showed any message box across all six runs.
        Assert.Empty(_messages)
    End Sub

    <Fact>
    Public Sub DataAdminMerges_MoveTheReferences_AndAnInUseDeleteIsRefused()
        TestDatabase.Open()
        Dim oldControl As Integer? = APSV.DataLayer.MachineControlSystem.Save(True, Nothing, DataAdminTests.NewName("Old control")).ReturnValue
        Dim newControl As Integer? = APSV.DataLayer.MachineControlSystem.Save(True, Nothing, DataAdminTests.NewName("New control")).ReturnValue
        Dim oldRange As Integer? = APSV.DataLayer.MachineRange.Save(True, Nothing, DataAdminTests.NewName("Old range")).ReturnValue
        Dim newRange As Integer? = APSV.DataLayer.MachineRange.Save(True, Nothing, DataAdminTests.NewName("New range")).ReturnValue
        Dim oldModel As Integer? = APSV.DataLayer.MachineModel.Save(True, Nothing, DataAdminTests.NewName("Old model"), newRange).ReturnValue
        Dim newModel As Integer? = APSV.DataLayer.MachineModel.Save(True, Nothing, DataAdminTests.NewName("New model"), newRange).ReturnValue
        Dim movedModel As Integer? = APSV.DataLayer.MachineModel.Save(True, Nothing, DataAdminTests.NewName("Moved model"), oldRange).ReturnValue
        ' The machine uses the old model and the old control system, so both are in use.
        ' LAST_INSERT_ID returns its new ID.
        Dim machine = TestDatabase.RunAsAdministrator($"INSERT INTO Machine (MachineModelID, MachineControlSystemID) VALUES ({oldModel}, {oldControl}); SELECT LAST_INSERT_ID()")

        ' A control system machines use cannot be deleted from the list.
        Dim fields = OpenList("MachineControlSystem_List")
        ' The old control system is in use by the machine, so deleting it fails. The Save reports
        ' one record not saved, and the row still exists.
        ClickDelete(GridView(fields), "MACHINECONTROLSYSTEMID", oldControl)
        SaveList(fields)
        Assert.Contains(_messages, Function(message) message.Contains("1 record(s) could not be saved"))
        Assert.Equal("1", TestDatabase.RunAsAdministrator($"SELECT COUNT(*) FROM MachineControlSystem WHERE MachineControlSystemID = {oldControl}"))

        ' Each merge dialog opens on the old record, selects the new one and saves. The control
        ' system and the model are merged before the range.
        RunDialog(GetType(MIRELIA.Main.Screens.MachineControlSystem_Merge.Editor.Configuration), New MIRELIA.Main.Screens.MachineControlSystem_Merge.Editor.SpawnParameters With {.MachineControlSystemID = oldControl},
            Sub(f)
                f.NewMachineControlSystemIDComboBox.SelectedValue = newControl
                f.MainSaveButton.ButtonControl.PerformClick()
            End Sub)
        RunDialog(GetType(MIRELIA.Main.Screens.MachineModel_Merge.Editor.Configuration), New MIRELIA.Main.Screens.MachineModel_Merge.Editor.SpawnParameters With {.MachineModelID = oldModel},
            Sub(f)
                f.NewMachineModelIDComboBox.SelectedValue = newModel
                f.MainSaveButton.ButtonControl.PerformClick()
            End Sub)
        RunDialog(GetType(MIRELIA.Main.Screens.MachineRange_Merge.Editor.Configuration), New MIRELIA.Main.Screens.MachineRange_Merge.Editor.SpawnParameters With {.MachineRangeID = oldRange},
            Sub(f)
                f.NewMachineRangeIDComboBox.SelectedValue = newRange
                f.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        ' RunAsAdministrator returns a row's columns joined by a tab, so the machine must now
        ' point to the new model and the new control system.
        Assert.Equal($"{newModel}{vbTab}{newControl}", TestDatabase.RunAsAdministrator($"SELECT MachineModelID, MachineControlSystemID FROM Machine WHERE MachineID = {machine}"))
        ' The model that was on the old range moves to the new range.
        Assert.Equal($"{newRange}", TestDatabase.RunAsAdministrator($"SELECT MachineRangeID FROM MachineModel WHERE MachineModelID = {movedModel}"))
        ' The three counts sum to 0, so each merge also deleted its old record.
        Assert.Equal("0", TestDatabase.RunAsAdministrator($"SELECT (SELECT COUNT(*) FROM MachineControlSystem WHERE MachineControlSystemID = {oldControl}) + (SELECT COUNT(*) FROM MachineModel WHERE MachineModelID = {oldModel}) + (SELECT COUNT(*) FROM MachineRange WHERE MachineRangeID = {oldRange})"))
    End Sub

End Class
