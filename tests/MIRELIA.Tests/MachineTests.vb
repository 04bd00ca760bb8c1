Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports OfficeOpenXml

''' <summary>
''' Machines: a machine order's machine with its required fields, its transfer to another client
''' with its service history, and the machine reports from the database's machines.
''' </summary>
Public Class MachineTests

    ''' <summary>
    ''' Opens the test database again for each test's new instance.
    ''' </summary>
    Public Sub New()
        TestDatabase.Open()
    End Sub

    ''' <summary>A confirmed machine order for a new client with its machine (model VTC-x, serial no given).</summary>
    Friend Shared Function NewMachine(serialNo As String, ByRef clientID As Integer?) As Integer?
        ' NewOrder fills clientID and supplierID through its ByRef parameters. Type 1 makes it a
        ' machine order.
        Dim supplierID As Integer?
        Dim salesOrderID = SalesTests.NewOrder(1, clientID, supplierID)
        ' Saves a range, then a model named "VTC-" plus the serial number under that range.
        Dim rangeID = APSV.DataLayer.MachineRange.Save(True, Nothing, "Range " & serialNo).ReturnValue
        Dim modelID = APSV.DataLayer.MachineModel.Save(True, Nothing, "VTC-" & serialNo, rangeID).ReturnValue
        ' Sale type and supplier are required.
        Dim refused = APSV.DataLayer.Machine.Save(Nothing, Nothing, Nothing, Nothing, Nothing, 1000D, Nothing, Nothing, modelID, 700D, Nothing, salesOrderID, Nothing, serialNo, Nothing, supplierID, Nothing, Nothing, Nothing)
        Assert.False(refused.Success)
        Assert.Contains("Sale Type", refused.UserErrorMessage)
        ' Uses the same call with every required value filled. ReturnValue is the new machine's
        ' ID.
        Dim saved = APSV.DataLayer.Machine.Save(Nothing, Nothing, Nothing, Nothing, Nothing, 1000D, 10D, Nothing, modelID, 700D, "PO-" & serialNo, salesOrderID, 1, serialNo, "5-axis", supplierID, Nothing, Nothing, Nothing)
        Assert.True(saved.Success, saved.UserErrorMessage)
        ' Totals are recalculated after the machine is added, before the order is confirmed.
        Assert.True(APSV.DataLayer.SalesOrder_CalcTotals.Execute(salesOrderID).Success)
        Assert.True(APSV.DataLayer.SalesOrder_Confirm.Execute(salesOrderID).Success)
        Return saved.ReturnValue
    End Function

    <Fact>
    Public Sub MachineSave_MakesTheOrdersMachine_WhichTheConfirmedMachinesListShows()
        Dim clientID As Integer?
        Dim serialNo = "SN" & (Date.Now.Ticks Mod 100000000).ToString
        Dim machineID = NewMachine(serialNo, clientID)
        ' The full name joins model and serial number, so serial SN123 gives "VTC-SN123 (SN123)".
        With APSV.DataLayer.Machine_List.Get(serialNo, clientID, True, Nothing)
            Assert.Equal(1, .RowCount)
            Assert.Equal(machineID, .Data.Rows(0).Field(Of Integer?)(Machine_List.Fields.MACHINEID))
            Assert.Equal("VTC-" & serialNo & " (" & serialNo & ")", .Data.Rows(0).Field(Of String)(Machine_List.Fields.MACHINEFULLNAME))
        End With
        ' The machine's discounted price is the order's goods total.
        Dim salesOrderID = APSV.DataLayer.Machine.Get(machineID).GetSingleValue(Of Integer?)(Machine.Fields.SALESORDERID)
        ' With 1000 and 10 passed in NewMachine, the goods total comes to 900, which is 1000 less
        ' 10 percent.
        Assert.Equal(900D, CDec(APSV.DataLayer.SalesOrder.Get(salesOrderID).GetSingleValue(Of Decimal?)(SalesOrder.Fields.GOODSTOTAL)))
    End Sub

    <Fact>
    Public Sub Transfer_MovesTheMachineAndItsHistoryToTheNewClient()
        Dim clientID, otherClientID, otherSupplierID As Integer?
        Dim serialNo = "TR" & (Date.Now.Ticks Mod 100000000).ToString
        Dim machineID = NewMachine(serialNo, clientID)
        ' This only creates a second client to transfer the machine to. Its order ID is not kept.
        SalesTests.NewOrder(3, otherClientID, otherSupplierID)
        ' Logging an issue before the transfer gives the machine a history that must follow it.
        Dim issue = APSV.DataLayer.Issue.Save(1, Nothing, "Noise at 8000 rpm", Nothing, "Spindle noise", machineID)
        Assert.True(issue.Success, issue.UserErrorMessage)

        ' A transfer to the machine's own client is refused.
        Dim sameClient = APSV.DataLayer.Machine_Transfer.Execute(machineID, clientID, Nothing)
        Assert.False(sameClient.Success)
        ' The transfer creates a new machine record for the other client and returns its ID. The
        ' new record keeps the serial number and gets a transfer date, and the old record is
        ' flagged as transferred.
        Dim transfer = APSV.DataLayer.Machine_Transfer.Execute(machineID, otherClientID, Nothing)
        Assert.True(transfer.Success, transfer.UserErrorMessage)
        Dim newMachineID = transfer.ReturnValue

        With APSV.DataLayer.Machine.Get(newMachineID)
            Assert.Equal(otherClientID, .GetSingleValue(Of Integer?)(Machine.Fields.CLIENTID))
            Assert.Equal(serialNo, .GetSingleValue(Of String)(Machine.Fields.SERIALNO))
            Assert.NotNull(.GetSingleValue(Of Date?)(Machine.Fields.TRANSFERDATE))
        End With
        Assert.True(APSV.DataLayer.Machine.Get(machineID).GetSingleValue(Of Boolean)(Machine.Fields.HASBEENTRANSFERRED))
        Assert.Equal(1, APSV.DataLayer.Machine_List.Get(serialNo, otherClientID, True, Nothing).RowCount)
        Assert.Equal(0, APSV.DataLayer.Machine_List.Get(serialNo, clientID, False, Nothing).RowCount)
        ' The issue logged against the old machine is listed under the new machine's ID.
        Assert.Equal(1, APSV.DataLayer.Issue_List.Get(Nothing, Nothing, Nothing, Nothing, newMachineID, Nothing, Nothing).RowCount)
    End Sub

    <Fact>
    Public Sub Reports_RenderTheDatabasesMachines()
        Dim clientID As Integer?
        Dim serialNo = "RP" & (Date.Now.Ticks Mod 100000000).ToString
        Dim machineID = NewMachine(serialNo, clientID)
        ' Ladder and MainBSoftware are set directly in the database, and the history report must
        ' then show the ladder value.
        TestDatabase.RunAsAdministrator($"UPDATE Machine SET Ladder = 'LD-{serialNo}', MainBSoftware = 'MB-{serialNo}' WHERE MachineID = {machineID};")

        ' The attachment renders the report to PDF bytes. SalesTests.PdfText extracts their text
        ' for the checks.
        Dim machines As New CloudStreet.Reporting.EmailReportAttachment(New MIRELIA.Common.Reports.Machine.Custom.Report(clientID, Nothing, Nothing), CloudStreet.Reporting.EmailReportAttachment.FileTypeOption.PDF)
        Assert.Contains(serialNo, SalesTests.PdfText(machines.ByteData))

        Dim history As New CloudStreet.Reporting.EmailReportAttachment(New MIRELIA.Common.Reports.MachineHistory.Custom.Report(machineID.Value), CloudStreet.Reporting.EmailReportAttachment.FileTypeOption.PDF)
        Dim historyText = SalesTests.PdfText(history.ByteData)
        Assert.Contains("VTC-" & serialNo, historyText)
        Assert.Contains("LD-" & serialNo, historyText)

        ' The Excel export is opened with the package reader, and the serial number must be one of
        ' the first worksheet's cell texts.
        Dim list As New CloudStreet.Reporting.EmailReportAttachment(New MIRELIA.Common.Reports.MachineExport.Excel.Report(clientID, Nothing, Nothing, True), CloudStreet.Reporting.EmailReportAttachment.FileTypeOption.XLSX)
        Using package As New ExcelPackage(list.MemoryStream)
            Assert.Contains(package.Workbook.Worksheets(1).Cells.Select(Function(cell) cell.Text), Function(value) value = serialNo)
        End Using
    End Sub

End Class
