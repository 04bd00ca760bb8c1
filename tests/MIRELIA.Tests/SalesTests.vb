Imports System.Reflection
Imports CloudStreet.WinForms.Base
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers

''' <summary>
''' Sales orders: the "Add Order" dialog, an order's totals and states through the procedures the
''' order screens run, the quotation PDF and the message the Outlook stand-in receives.
''' </summary>
Public Class SalesTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so the test database is opened
    ''' before every test here.
    ''' </summary>
    Public Sub New()
        TestDatabase.Open()
    End Sub

    ''' <summary>A new order of the type for a client and a supplier (new ones unless given).</summary>
    Friend Shared Function NewOrder(orderTypeID As Integer, ByRef clientID As Integer?, ByRef supplierID As Integer?) As Integer?
        ' The last eight digits of the clock's tick count, so names saved by one call are unlikely
        ' to match those of earlier calls or runs.
        Dim stamp = (Date.Now.Ticks Mod 100000000).ToString
        ' ByRef hands back the client and supplier the caller did not pass, so NewLine and later
        ' orders can reuse them; a value already given is kept and nothing is saved for it.
        If Not clientID.HasValue Then clientID = APSV.DataLayer.Client.Save(Nothing, Nothing, Nothing, "Client " & stamp, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).ReturnValue
        If Not supplierID.HasValue Then supplierID = APSV.DataLayer.Supplier.Save(Nothing, Nothing, Nothing, "Supplier " & stamp, Nothing, Nothing, Nothing).ReturnValue
        ' Only the client goes onto the order; the supplier is used by the lines NewLine saves
        ' against it.
        Dim order = APSV.DataLayer.SalesOrder.Save(Nothing, Nothing, "PO " & stamp, Nothing, Nothing, False, Date.Now, Nothing, orderTypeID, Nothing, Nothing,
                                                    Nothing, Nothing, Nothing, clientID, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A failed save fails the test here with the procedure's own message, before a missing ID
        ' could cause a later, less clear failure.
        Assert.True(order.Success, order.UserErrorMessage)
        Return order.ReturnValue
    End Function

    ''' <summary>
    ''' Line prices are worked out from quantity and unit prices, e.g. 2 × 55 = 110 to the customer
    ''' and 2 × 40 = 80 from the supplier; passing lineID saves over that line instead of adding
    ''' one.
    ''' </summary>
    Friend Shared Function NewLine(salesOrderID As Integer?, supplierID As Integer?, partName As String, quantity As Integer, supplierUnit As Decimal, customerUnit As Decimal, Optional lineID As Integer? = Nothing, Optional machineID As Integer? = Nothing) As Integer?
        ' Each call saves a new part under the name, even when it rewrites an existing line.
        Dim partID = APSV.DataLayer.Part.Save(3, Nothing, Nothing, Nothing, partName, Nothing, True).ReturnValue
        Dim line = APSV.DataLayer.SalesOrderLine.Save(quantity * customerUnit, customerUnit, Nothing, machineID, Nothing, partID, quantity, salesOrderID, lineID, supplierID, quantity * supplierUnit, supplierUnit)
        Assert.True(line.Success, line.UserErrorMessage)
        Return line.ReturnValue
    End Function

    Private Shared Function Order(salesOrderID As Integer?) As DataRow
        ' Reads the order again on every call, so values a procedure has just written are seen;
        ' Rows(0) throws if no order has that ID.
        Return APSV.DataLayer.SalesOrder.Get(salesOrderID).Data.Rows(0)
    End Function

    <Fact>
    Public Sub Totals_FollowTheLinesAsTheyAreAddedAndChanged()
        Dim clientID, supplierID As Integer?
        Dim salesOrderID = NewOrder(3, clientID, supplierID)
        Dim lineID = NewLine(salesOrderID, supplierID, "Way cover", 2, 40D, 55D)
        NewLine(salesOrderID, supplierID, "Coolant pump", 1, 100D, 150D)
        ' The totals are checked only after this procedure has run over the order's current lines.
        Assert.True(APSV.DataLayer.SalesOrder_CalcTotals.Execute(salesOrderID).Success)
        ' Goods total is the sum of customer line prices: 2 × 55 + 1 × 150 = 260.
        Assert.Equal(260D, CDec(Order(salesOrderID).Field(Of Decimal?)(SalesOrder.Fields.GOODSTOTAL)))
        ' Supplier total: 2 × 40 + 1 × 100 = 180.
        Assert.Equal(180D, CDec(Order(salesOrderID).Field(Of Decimal?)(SalesOrder.Fields.SUPPLIERPRICETOTAL)))

        ' The first line's quantity goes from 2 to 5; its line prices are recomputed from its unit prices.
        NewLine(salesOrderID, supplierID, "Way cover", 5, 40D, 55D, lineID)
        Assert.True(APSV.DataLayer.SalesOrder_CalcTotals.Execute(salesOrderID).Success)
        Dim row = Order(salesOrderID)
        ' 5 × 55 + 150 = 425 once the first line holds five.
        Assert.Equal(425D, CDec(row.Field(Of Decimal?)(SalesOrder.Fields.GOODSTOTAL)))
        ' With nothing else given on the order, the order total equals the goods total.
        Assert.Equal(425D, CDec(row.Field(Of Decimal?)(SalesOrder.Fields.ORDERTOTAL)))
        ' Profit is goods less supplier total: 425 − (5 × 40 + 100) = 425 − 300 = 125.
        Assert.Equal(125D, CDec(row.Field(Of Decimal?)(SalesOrder.Fields.PROFITTOTAL)))
        ' Field(Of Boolean) throws on a null column, so this also requires the procedure to have
        ' set the flag.
        Assert.True(row.Field(Of Boolean)(SalesOrder.Fields.HASSALESORDERLINE))
    End Sub

    <Fact>
    Public Sub ConfirmUnconfirmAndCancel_ChangeTheOrdersStatus_AndRefuseWhatTheStatusDoesNotAllow()
        Dim clientID, supplierID As Integer?
        Dim salesOrderID = NewOrder(3, clientID, supplierID)
        ' A spare part order needs a line before it can be confirmed.
        Dim refused = APSV.DataLayer.SalesOrder_Confirm.Execute(salesOrderID)
        ' The refusal comes back as a failed result carrying a message for the user, not as an
        ' exception.
        Assert.False(refused.Success)
        Assert.Contains("add a line", refused.UserErrorMessage)
        ' With one line in place, the same confirm succeeds.
        NewLine(salesOrderID, supplierID, "Spindle belt", 1, 10D, 20D)

        Assert.True(APSV.DataLayer.SalesOrder_Confirm.Execute(salesOrderID).Success)
        ' Confirming moves the order to status 3 and sets its confirmed flag.
        Assert.Equal(3, Order(salesOrderID).Field(Of Integer?)(SalesOrder.Fields.ORDERSTATUSID))
        Assert.True(Order(salesOrderID).Field(Of Boolean)(SalesOrder.Fields.ISCONFIRMED))
        ' A confirmed order cannot be cancelled directly; it has to be re-opened first, as the
        ' next steps do.
        Assert.False(APSV.DataLayer.SalesOrder_Cancel.Execute(salesOrderID).Success)

        ' Re-opening gives status 6, the status the editor test below expects of a newly saved
        ' order.
        Assert.True(APSV.DataLayer.SalesOrder_ReOpen.Execute(salesOrderID).Success)
        Assert.Equal(6, Order(salesOrderID).Field(Of Integer?)(SalesOrder.Fields.ORDERSTATUSID))
        Assert.True(Order(salesOrderID).Field(Of Boolean)(SalesOrder.Fields.ISNOTCONFIRMED))

        ' Once unconfirmed, cancelling succeeds with status 5, and a cancelled order is then
        ' refused confirmation.
        Assert.True(APSV.DataLayer.SalesOrder_Cancel.Execute(salesOrderID).Success)
        Assert.Equal(5, Order(salesOrderID).Field(Of Integer?)(SalesOrder.Fields.ORDERSTATUSID))
        Assert.False(APSV.DataLayer.SalesOrder_Confirm.Execute(salesOrderID).Success)
    End Sub

    <Fact>
    Public Sub Quotation_StampsTheOrder_AndItsPdfCarriesTheLines_ToTheOutlookStandIn()
        Dim clientID, supplierID As Integer?
        Dim salesOrderID = NewOrder(3, clientID, supplierID)
        NewLine(salesOrderID, supplierID, "Turret clamp ring", 4, 9D, 21D)
        ' The quotation procedure sets status 2 and stamps the quoted date.
        Assert.True(APSV.DataLayer.SalesOrder_Quotation.Execute(salesOrderID).Success)
        Dim row = Order(salesOrderID)
        Assert.Equal(2, row.Field(Of Integer?)(SalesOrder.Fields.ORDERSTATUSID))
        ' .Value throws if the procedure left the quoted date null.
        Assert.Equal(Date.Today, row.Field(Of Date?)(SalesOrder.Fields.QUOTEDDATE).Value)

        ' The report is rendered to PDF bytes in memory; PdfText turns them into text to find the
        ' line's part name.
        Dim pdf As New CloudStreet.Reporting.EmailReportAttachment(New MIRELIA.Common.Reports.PartQuotation.Custom.Report(salesOrderID, "Administrator"), CloudStreet.Reporting.EmailReportAttachment.FileTypeOption.PDF)
        Assert.Contains("Turret clamp ring", PdfText(pdf.ByteData))

        ' EmailHelper hands the message to the running Outlook (stubs/Outlook, started by tests/run.sh); a
        ' database that is not live needs the test address of the options, which the message then goes to.
        Assert.True(APSV.DataLayer.Config.Save("MIRELIA", "sales@example.com", Nothing, Nothing, Nothing, "M", Nothing, Nothing, Nothing, Nothing, "test@example.com", Nothing, Nothing).Success)
        ' MIRELIA_OUTBOX, when set, overrides the default folder under the user's profile.
        Dim outbox = If(Environment.GetEnvironmentVariable("MIRELIA_OUTBOX"), IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "MIRELIA", "Outbox"))
        ' Counting the messages already there lets the wait below recognise a new one by count
        ' alone; a missing folder counts as none.
        Dim before = If(IO.Directory.Exists(outbox), IO.Directory.GetFiles(outbox, "*.txt").Length, 0)
        Dim email As New EmailHelper With {.Subject = "MireLia Price and Delivery", .Body = "Please see the attached Spares Quotation Form.", .IsAllowBlankRecipient = True}
        email.AddRecipient("buyer@example.com")
        ' A fresh report instance is attached to the mail; the PDF built above served only the
        ' text check.
        email.AttachPDFReport(New MIRELIA.Common.Reports.PartQuotation.Custom.Report(salesOrderID, "Administrator"))
        ' Failures come back in the result rather than as exceptions; a critical error carries its
        ' message into the assertion.
        Dim result = email.OpenOutlookMessage()
        Assert.False(result.IsCriticalError, result.CriticalErrorMessage)
        ' The outbox's messages, oldest first, once there are more than count of them (or after five seconds).
        Dim waitForMessages = Function(count As Integer) As String()
                                  ' Starts empty, so a folder that never appears yields an empty
                                  ' array.
                                  Dim files As String() = {}
                                  ' 50 attempts with a 100 ms sleep give the five seconds; the
                                  ' loop stops early once the count is passed.
                                  For attempt = 1 To 50
                                      ' Sorting by full path puts the file names in order, which
                                      ' is what makes Last() below the newest message.
                                      files = If(IO.Directory.Exists(outbox), IO.Directory.GetFiles(outbox, "*.txt").OrderBy(Function(f) f).ToArray(), {})
                                      If files.Length > count Then Exit For
                                      Threading.Thread.Sleep(100)
                                  Next
                                  ' Returns whatever was found even if the count was never passed;
                                  ' the caller's assertion decides.
                                  Return files
                              End Function
        Dim written = waitForMessages(before)
        Assert.True(written.Length > before, "no message reached the outbox")
        ' The last file by name is taken as the message just written.
        Dim message = IO.File.ReadAllText(written.Last())
        Assert.Contains("Subject: MireLia Price and Delivery", message)
        Assert.Contains("To: test@example.com", message)
        ' Lines are split on LF only; Substring(12) drops the 12 characters of "Attachment: " and
        ' Trim removes any trailing CR, leaving a file name inside the outbox.
        Dim attachment = message.Split({vbLf}, StringSplitOptions.None).First(Function(l) l.StartsWith("Attachment: ")).Substring(12).Trim()
        ' The attached PDF, read back from the outbox, must carry the same part name as the one
        ' rendered above.
        Assert.Contains("Turret clamp ring", PdfText(IO.File.ReadAllBytes(IO.Path.Combine(outbox, attachment))))

        ' An alert keeps its recipients under a test address; its BCC goes in its own field, not in CC.
        APSV.AlertEmailAddress = "alerts@example.com"
        ' The Finally clears the alert address even when sending fails, so later tests do not run
        ' with it set.
        Try
            Dim alert As New EmailHelper With {.Subject = "MireLia alert", .Body = "A job failed."}
            alert.AddRecipient("alerts@example.com")
            alert.AddBCCRecipient("manager@example.com")
            Assert.False(alert.OpenOutlookMessage().IsCriticalError)
        Finally
            APSV.AlertEmailAddress = Nothing
        End Try
        ' Waits for more than before + 1 messages, i.e. for this alert's after the quotation's.
        Dim alertLines = IO.File.ReadAllLines(waitForMessages(before + 1).Last())
        ' Take(2) compares only the first two lines: the alert recipient in To and an empty CC,
        ' where the BCC recipient must not appear.
        Assert.Equal({"To: alerts@example.com", "CC: "}, alertLines.Take(2))
    End Sub

    Friend Shared Function PdfText(bytes As Byte()) As String
        ' The bytes go through a temporary file because pdftotext reads its input from a path.
        Dim pdfPath = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(pdfPath, bytes)
        ' -layout keeps the page layout in the text and "-" sends the text to standard output,
        ' redirected here; redirection needs UseShellExecute False.
        Dim pdftotext = Process.Start(New ProcessStartInfo("pdftotext", $"-layout ""{pdfPath}"" -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Standard output is read to its end before waiting for exit, so a full pipe cannot leave
        ' both processes waiting on each other.
        Dim text = pdftotext.StandardOutput.ReadToEnd()
        pdftotext.WaitForExit()
        ' A non-zero exit fails here with pdftotext's code rather than in a later text check.
        Assert.Equal(0, pdftotext.ExitCode)
        Return text
    End Function

End Class

Partial Public Class ScreenTests

    <Fact>
    Public Sub SalesOrderEditor_RefusesAMissingOrderType_ThenReturnsTheNewOrder()
        ' Opens the test database before the client is written.
        TestDatabase.Open()
        ' The client is saved directly so the dialog only has to pick it.
        Dim clientID = APSV.DataLayer.Client.Save(Nothing, Nothing, Nothing, "Editor client " & (Date.Now.Ticks Mod 100000000).ToString, Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).ReturnValue
        ' The first step saves with no order type, which the editor refuses with a message box;
        ' the second picks type 3 and saves again, which closes the dialog.
        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.SalesOrder.Editor.Configuration), New MIRELIA.Main.Screens.SalesOrder.Editor.SpawnParameters,
            Sub(fields)
                ' Sets both the ID behind the selector and the text it shows.
                fields.ClientID = clientID
                fields.ClientIDSelector.Value = "Editor client"
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub,
            Sub(fields)
                fields.OrderTypeIDComboBox.SelectedValue = 3
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        Assert.Equal(System.Windows.Forms.DialogResult.OK, result.Result)
        ' The refusal's text was kept by RunDialog's message timer when it closed the box.
        Assert.Contains(_messages, Function(message) message.Contains("Please select an Order Type"))
        ' The fields object holds the new order's ID once the save has gone through.
        Dim salesOrderID = CType(result.Fields, MIRELIA.Main.Screens.SalesOrder.Editor.Fields).SalesOrderID
        With APSV.DataLayer.SalesOrder.Get(salesOrderID).Data.Rows(0)
            Assert.Equal(clientID, .Field(Of Integer?)(SalesOrder.Fields.CLIENTID))
            Assert.Equal(3, .Field(Of Integer?)(SalesOrder.Fields.ORDERTYPEID))
            ' A newly saved order has status 6.
            Assert.Equal(6, .Field(Of Integer?)(SalesOrder.Fields.ORDERSTATUSID))
        End With
    End Sub

    <Fact>
    Public Sub SalesOrderLineEditor_ComputesTheLinePricesAsTheQuantityChanges_ThenSavesTheLineAndTheTotals()
        TestDatabase.Open()
        ' A spare part line is for a machine of the client's confirmed machine order.
        Dim clientID, supplierID As Integer?
        ' The stamp keeps serial numbers of different runs apart; clientID goes in ByRef and is
        ' used for the order below.
        Dim machineID = MachineTests.NewMachine("SN" & (Date.Now.Ticks Mod 100000000).ToString, clientID)
        Dim salesOrderID = SalesTests.NewOrder(3, clientID, supplierID)
        ' The line starts at 2 × 12.5 = 25 to the customer and 2 × 8 = 16 from the supplier, tied
        ' to the machine.
        Dim lineID = SalesTests.NewLine(salesOrderID, supplierID, "Tool clamp", 2, 8D, 12.5D, Nothing, machineID)
        Dim linePrices As Decimal?() = Nothing
        ' The quantity is typed and the box left, as a user moves on to the next box.
        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.SalesOrderLine.Editor.Configuration), New MIRELIA.Main.Screens.SalesOrderLine.Editor.SpawnParameters With {.SalesOrderLineID = lineID},
            Sub(fields)
                ' Focus has to be in the quantity box first, so that moving it on counts as
                ' leaving that box.
                fields.QuantityTextBox.Focus()
                fields.QuantityTextBox.Value = 3
                fields.SupplierUnitPriceTextBox.Focus()
            End Sub,
            Sub(fields)
                ' Captured here and checked once OpenDialog has returned, after the first step's
                ' events have run.
                linePrices = {fields.CustomerLinePriceTextBox.Value, fields.SupplierLinePriceTextBox.Value}
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        ' 3 × 12.5 = 37.5 for the customer line price.
        Assert.Equal(37.5D, CDec(linePrices(0)))
        ' 3 × 8 = 24 for the supplier line price.
        Assert.Equal(24D, CDec(linePrices(1)))
        Assert.Equal(System.Windows.Forms.DialogResult.OK, result.Result)
        With APSV.DataLayer.SalesOrder.Get(salesOrderID).Data.Rows(0)
            ' Saving the line also updated the order totals, which hold only this line: 37.5 and
            ' 24.
            Assert.Equal(37.5D, CDec(.Field(Of Decimal?)(SalesOrder.Fields.GOODSTOTAL)))
            Assert.Equal(24D, CDec(.Field(Of Decimal?)(SalesOrder.Fields.SUPPLIERPRICETOTAL)))
        End With
    End Sub

End Class
