Imports System.Windows.Forms
Imports MIRELIA.Common.Helpers
Imports Silos = MIRELIA.Common.DAL.Silos

''' <summary>
''' The clients' screens: the address, contact and contact log editors driven as a user drives them,
''' and the client data rules through the silos.
''' </summary>
Partial Public Class ScreenTests

    <Fact>
    Public Sub AddressEditor_SavesANewAddress_ThenEditsIt_ReturningItsID()
        ' The test database is opened before the dialog loads any data.
        TestDatabase.Open()
        ' RunDialog opens the editor with these spawn parameters and runs the lambda against its
        ' fields. The dialog's Result and Fields are then read below.
        Dim added = RunDialog(GetType(MIRELIA.Main.Screens.Address.Editor.Configuration), New MIRELIA.Main.Screens.Address.Editor.SpawnParameters,
            Sub(fields)
                fields.Address1TextBox.Value = "4 Mill Lane"
                fields.TownTextBox.Value = "Leeds"
                ' The postcode is typed in lower case; the reopened editor shows it in upper case.
                fields.PostcodeTextBox.Value = "ls1 4ap"
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)
        Assert.Equal(DialogResult.OK, added.Result)
        ' After the save, the closed dialog's fields hold the new address's ID.
        Dim addressID As Integer? = added.Fields.AddressID
        Assert.True(addressID.HasValue)

        ' Passing the AddressID opens the same address for editing instead of a blank one.
        Dim edited = RunDialog(GetType(MIRELIA.Main.Screens.Address.Editor.Configuration), New MIRELIA.Main.Screens.Address.Editor.SpawnParameters With {.AddressID = addressID},
            Sub(fields)
                Assert.Equal("4 Mill Lane", fields.Address1TextBox.Value)
                Assert.Equal("LS1 4AP", fields.PostcodeTextBox.Value)
                fields.CountyTextBox.Value = "West Yorkshire"
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)
        ' Getting the same ID back shows that the second save updated the row rather than
        ' inserting a new one.
        Assert.Equal(addressID, CType(edited.Fields.AddressID, Integer?))
        Assert.Equal("West Yorkshire", APSV.DataLayer.Address.Get(addressID).GetSingleValue(Of String)(Silos.Address.Fields.COUNTY))
    End Sub

    <Fact>
    Public Sub ContactEditor_RefusesAContactWithoutAName_ThenAddsItToTheClient()
        TestDatabase.Open()
        Dim clientID As Integer? = APSV.DataLayer.Client.Save(Nothing, Nothing, Nothing, "Contact Test Ltd", Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).ReturnValue
        ' The two lambdas run in order. The first saves with no name and is refused with a
        ' message; the second supplies a name and saves again, which lets the dialog close with
        ' OK.
        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.Contact.Editor.Configuration), New MIRELIA.Main.Screens.Contact.Editor.SpawnParameters With {.ClientID = clientID},
            Sub(fields)
                fields.PositionTextBox.Value = "Buyer"
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub,
            Sub(fields)
                fields.FirstNameTextBox.Value = "Ann"
                fields.IsKeyContactCheckBox.IsChecked = True
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, result.Result)
        ' _messages collects the text of each message box shown while the dialog ran.
        Assert.Contains(_messages, Function(message) message.Contains("Please enter the contact's first or last name"))
        With APSV.DataLayer.Contact.Get(clientID, Nothing, False, Nothing)
            ' Exactly one contact exists, so the refused save added nothing.
            Assert.Equal(1, .RowCount)
            Assert.Equal("Ann", .Data.Rows(0).Field(Of String)(Silos.Contact.Fields.CONTACTSHORTNAME))
            ' The contact is saved as active even though no active box was set.
            Assert.True(.Data.Rows(0).Field(Of Boolean)(Silos.Contact.Fields.ISACTIVE))
        End With
    End Sub

    <Fact>
    Public Sub ContactLogEditor_AddsAnEntry_ThenCompletesIt()
        TestDatabase.Open()
        Dim clientID As Integer? = APSV.DataLayer.Client.Save(Nothing, Nothing, Nothing, "Contact Log Test Ltd", Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).ReturnValue
        ' Opened with only a ClientID, the editor adds a new log entry for that client and shows
        ' the client's name.
        Dim added = RunDialog(GetType(MIRELIA.Main.Screens.ContactLog_Client.Editor.Configuration), New MIRELIA.Main.Screens.ContactLog_Client.Editor.SpawnParameters With {.ClientID = clientID},
            Sub(fields)
                Assert.Equal("Contact Log Test Ltd", fields.ClientNameTextBox.Value)
                fields.SubjectTextBox.Value = "Quote for a lathe"
                fields.NotesTextBox.Value = "Call back next week."
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)
        Assert.Equal(DialogResult.OK, added.Result)
        Dim contactLogID As Integer? = added.Fields.ContactLogID

        Dim completed = RunDialog(GetType(MIRELIA.Main.Screens.ContactLog_Client.Editor.Configuration), New MIRELIA.Main.Screens.ContactLog_Client.Editor.SpawnParameters With {.ContactLogID = contactLogID},
            Sub(fields)
                Assert.Equal("Quote for a lathe", fields.SubjectTextBox.Value)
                ' Complete is clicked before Save, so the saved entry carries the Completed
                ' status.
                fields.Main_CompleteContactLogButton.ButtonControl.PerformClick()
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)
        Assert.Equal(DialogResult.OK, completed.Result)
        With APSV.DataLayer.ContactLog.Get(clientID, Nothing, Nothing, Nothing)
            Assert.Equal("Completed", .GetSingleValue(Of String)(Silos.ContactLog.Fields.CONTACTLOGSTATUSNAME))
            ' The entry records the initials of the user who added it.
            Assert.Equal("ADM", .GetSingleValue(Of String)(Silos.ContactLog.Fields.ADDEDBYUSERINITIALS))
        End With
    End Sub

    <Fact>
    Public Sub Client_RefusesABlankName_ThenDeleteTakesItsContactsLogAndAddresses()
        TestDatabase.Open()
        ' A name of only spaces counts as blank and is refused.
        Dim refused = APSV.DataLayer.Client.Save(Nothing, Nothing, Nothing, "  ", Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        Assert.False(refused.Success)
        Assert.Contains("Please enter a Client Name", refused.UserErrorMessage)

        Dim addressID As Integer? = APSV.DataLayer.Address.Save("1 Dock Road", Nothing, Nothing, Nothing, Nothing, Nothing, "BT3 9AA", "Belfast").ReturnValue
        Dim clientID As Integer? = APSV.DataLayer.Client.Save(Nothing, Nothing, Nothing, "Delete Test Ltd", Nothing, Nothing, False, addressID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).ReturnValue
        ' The client's main region comes from the address linked to it, not from any argument to
        ' Save.
        Assert.Equal("Northern Ireland", APSV.DataLayer.Client.Get(ClientID:=clientID).GetSingleValue(Of String)(Silos.Client.Fields.MAINREGIONNAME))
        APSV.DataLayer.Contact.Save(clientID, Nothing, Nothing, Nothing, Nothing, "Joe", Nothing, True, False, False, False, False, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        APSV.DataLayer.ContactLog_Client.Save(Nothing, Nothing, Nothing, clientID, Nothing, Nothing, Nothing, Nothing, "Notes", "Subject")

        ' Deleting the client removes its contacts, its contact log and its linked address too;
        ' each is checked below by a count of 0.
        Assert.True(APSV.DataLayer.Client.Delete(clientID).Success)
        Assert.Equal(0, APSV.DataLayer.Client.Get(ClientID:=clientID).RowCount)
        Assert.Equal(0, APSV.DataLayer.Contact.Get(clientID, Nothing, False, Nothing).RowCount)
        Assert.Equal(0, APSV.DataLayer.ContactLog.Get(clientID, Nothing, Nothing, Nothing).RowCount)
        Assert.Equal(0, APSV.DataLayer.Address.Get(addressID).RowCount)
    End Sub

    <Fact>
    Public Sub ClientReports_RenderTheDatabasesClientsToPdfAndExcel()
        TestDatabase.Open()
        ' The text in the tenth argument must appear in the PDF report next to the client's name.
        APSV.DataLayer.Client.Save(Nothing, Nothing, Nothing, "Report Test Ltd", Nothing, Nothing, False, Nothing, Nothing, "Gear cutting", Nothing, Nothing, Nothing, Nothing)

        Dim pdf As New CloudStreet.Reporting.EmailReportAttachment(New MIRELIA.Common.Reports.Client.Custom.Report(Nothing, Nothing, "Report Test"), CloudStreet.Reporting.EmailReportAttachment.FileTypeOption.PDF)
        ' The PDF bytes are turned into plain text so both values can be found with Contains.
        Dim text = SalesTests.PdfText(pdf.ByteData)
        Assert.Contains("Report Test Ltd", text)
        Assert.Contains("Gear cutting", text)

        Dim xlsx As New CloudStreet.Reporting.EmailReportAttachment(New MIRELIA.Common.Reports.ClientList.Excel.Report(Nothing, Nothing, "Report Test"), CloudStreet.Reporting.EmailReportAttachment.FileTypeOption.XLSX)
        ' The XLSX stream is opened with EPPlus, and the check passes if any cell's text on the
        ' "Report" sheet equals the client name.
        Using package As New OfficeOpenXml.ExcelPackage(xlsx.MemoryStream)
            Dim cells = package.Workbook.Worksheets("Report").Cells
            Assert.Contains(cells.Select(Function(cell) cell.Text), Function(value) value = "Report Test Ltd")
        End Using
    End Sub

End Class
