Imports System.Windows.Forms
Imports MIRELIA.Common.Helpers
Imports Silos = MIRELIA.Common.DAL.Silos

''' <summary>Client Details' contacts grid, edited in place and saved by the tab's own Save.</summary>
Partial Public Class ScreenTests

    ''' <summary>Ticks a check box cell as a user's click does, then clicks the row's name (the tick is taken on leaving the cell).</summary>
    Private Shared Sub Tick(grid As Control, column As String, keyName As String, keyValue As Object)
        ' The grid control wraps a single DataGridView; Single throws if there is none or more
        ' than one.
        Dim view = grid.Controls.OfType(Of DataGridView)().Single()
        ' The row is found by the key in its bound DataRowView and not by its position on screen,
        ' so the grid's sort order does not matter.
        Dim row = view.Rows.Cast(Of DataGridViewRow)().Single(Function(r) Equals(CType(r.DataBoundItem, DataRowView).Row(keyName), keyValue))
        view.CurrentCell = row.Cells.Cast(Of DataGridViewCell)().Single(Function(c) c.OwningColumn.DataPropertyName = column)
        ' The editor is opened, given the ticked value and marked dirty, which are the same steps
        ' a click on the box performs.
        view.BeginEdit(False)
        DirectCast(view.CurrentCell, IDataGridViewEditingCell).EditingCellFormattedValue = True
        view.NotifyCurrentCellDirty(True)
        ' Moving to the row's first visible cell ends the edit, and that is the point where the
        ' grid commits the tick to its row.
        view.CurrentCell = row.Cells.Cast(Of DataGridViewCell)().First(Function(c) c.Visible)
    End Sub

    <Fact>
    Public Sub ClientDetails_ContactsGrid_TicksAnotherKeyContact_AndItsSaveKeepsOnlyThatOne()
        ' The test signs in only when no user is signed in yet, so later tests in the same process
        ' reuse the user. LogIn returns Nothing on success.
        If CloudStreet.WinForms.Settings.WFSV.CurrentUser Is Nothing Then
            APSV.AppNamespace = System.Configuration.ConfigurationManager.AppSettings("AppNamespace")
            Assert.Null(MIRELIA.Main.Program.LogIn(TestDatabase.ADMIN_USERNAME, TestDatabase.ADMIN_PASSWORD))
        End If
        Dim clientID As Integer? = APSV.DataLayer.Client.Save(Nothing, Nothing, Nothing, "Contacts Grid Ltd", Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).ReturnValue
        ' The two contacts differ only in the fourth flag, which starts set on the first contact.
        ' The final check expects that flag to be cleared on the first contact once the second is
        ' ticked.
        Dim ann As Integer? = APSV.DataLayer.Contact.Save(clientID, Nothing, Nothing, Nothing, Nothing, "Ann", Nothing, True, False, False, True, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).ReturnValue
        Dim bob As Integer? = APSV.DataLayer.Contact.Save(clientID, Nothing, Nothing, Nothing, Nothing, "Bob", Nothing, True, False, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).ReturnValue

        RunDialog(GetType(MIRELIA.Main.Screens.Client.Details.Configuration), New MIRELIA.Main.Screens.Client.Details.SpawnParameters With {.ClientID = clientID},
            Sub(fields)
                fields.Tabs.SelectTab("Contact")
                Tick(fields.ContactGrid, Silos.Contact.Fields.ISKEYCONTACT, Silos.Contact.Fields.CONTACTID, bob)
                Tick(fields.ContactGrid, Silos.Contact.Fields.ISINVOICECONTACT, Silos.Contact.Fields.CONTACTID, bob)
                ' The tab's Save writes the grid, and IsDirty being false shows that every edit
                ' was taken.
                fields.ContactSaveButton.ButtonControl.PerformClick()
                Assert.False(fields.ContactGrid.IsDirty)
                ' The form is found from its Cancel button and closed, so RunDialog can return.
                fields.MainCancelButton.ButtonControl.FindForm().Close()
            End Sub)

        With APSV.DataLayer.Contact.Get(clientID, Nothing, False, Nothing).Data.AsEnumerable()
            Dim saved = .ToDictionary(Function(r) r.Field(Of String)(Silos.Contact.Fields.CONTACTSHORTNAME))
            ' The three flags are built into one string so a failure shows them all at once. Only
            ' the newly ticked key contact keeps the flag.
            Assert.Equal("Ann False, Bob True True", $"Ann {saved("Ann").Field(Of Boolean)(Silos.Contact.Fields.ISKEYCONTACT)}, Bob {saved("Bob").Field(Of Boolean)(Silos.Contact.Fields.ISKEYCONTACT)} {saved("Bob").Field(Of Boolean)(Silos.Contact.Fields.ISINVOICECONTACT)}")
        End With
    End Sub

End Class
