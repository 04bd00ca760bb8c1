Imports CloudStreet.Reporting
Imports OfficeOpenXml

''' <summary>The users report, rendered from the database's users to PDF and XLSX.</summary>
Public Class ReportTests

    ''' <summary>
    ''' Opens the test database for each test's new instance.
    ''' </summary>
    Public Sub New()
        TestDatabase.Open()
    End Sub

    <Fact>
    Public Sub DBUserReport_RendersUsersToPdfAndExcel()
        ' One report object is rendered twice, first to PDF and then to XLSX.
        Dim report As New MIRELIA.Common.Reports.DBUser.Excel.Report(Nothing, False, Nothing, False)

        Dim pdf As New EmailReportAttachment(report, EmailReportAttachment.FileTypeOption.PDF)
        Dim text = SalesTests.PdfText(pdf.ByteData)
        Assert.Contains("Admin", text)
        Assert.Contains("Administrator", text)

        Dim xlsx As New EmailReportAttachment(report, EmailReportAttachment.FileTypeOption.XLSX)
        Using package As New ExcelPackage(xlsx.MemoryStream)
            ' The XLSX output must contain a worksheet named "Report" with a cell reading
            ' "Administrator".
            Dim cells = package.Workbook.Worksheets("Report").Cells
            Assert.Contains(cells.Select(Function(cell) cell.Text), Function(value) value = "Administrator")
        End Using
    End Sub

End Class
