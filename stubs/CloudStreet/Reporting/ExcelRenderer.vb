' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Imports OfficeOpenXml
Imports CloudStreet.Reporting.Models
Imports CloudStreet.Reporting.Sections

Namespace CloudStreet.Reporting.Rendering

    ''' <summary>
    ''' Writes a report to an XLSX workbook with EPPlus: one sheet with the sections in order (titles,
    ''' texts, list records as label/value pairs, grids with their headings), and, where the
    ''' report was given a table, a second sheet with that table.
    ''' </summary>
    Friend Module ExcelRenderer

        Friend Function Render(report As CloudStreetReport) As Byte()
            Using pkg As New ExcelPackage()
                Dim ws = pkg.Workbook.Worksheets.Add("Report")
                Dim row = 1
                For Each s In report.Sections
                    If TypeOf s.Key Is HeaderProperties Then
                        Dim h = DirectCast(s.Key, HeaderProperties)
                        SetText(ws.Cells(row, 1), h.TitleText, True, If(h.TitleFontSize, 13))
                        If Not String.IsNullOrEmpty(h.SubTitleText) Then row += 1 : SetText(ws.Cells(row, 1), h.SubTitleText, False, If(h.SubTitleFontSize, 10))
                    ElseIf TypeOf s.Key Is TextSection Then
                        Dim t = DirectCast(s.Key, TextSection)
                        SetText(ws.Cells(row, 1), t.Text, t.Bold, 10)
                    ElseIf TypeOf s.Key Is ListSection Then
                        row = ListRows(ws, DirectCast(s.Key, ListSection), row)
                    Else
                        row = GridRows(ws, DirectCast(s.Key, GridSection), row)
                    End If
                    row += 2
                Next
                If report.Data IsNot Nothing Then pkg.Workbook.Worksheets.Add("Data").Cells("A1").LoadFromDataTable(report.Data, True)
                Return pkg.GetAsByteArray()
            End Using
        End Function

        Private Function ListRows(ws As ExcelWorksheet, s As ListSection, row As Integer) As Integer
            For Each dr In s.Records
                Dim count = If(s.Columns.Count = 0, 0, s.Columns.Max(Function(c) c.Items.Count))
                For i = 0 To count - 1
                    For c = 0 To s.Columns.Count - 1
                        If i >= s.Columns(c).Items.Count Then Continue For
                        Dim it = s.Columns(c).Items(i)
                        SetText(ws.Cells(row, 2 * c + 1), it.Label, True)
                        If it.StaticText IsNot Nothing Then
                            ws.Cells(row, 2 * c + 2).Value = it.StaticText
                        ElseIf it.FieldName IsNot Nothing AndAlso dr IsNot Nothing Then
                            SetValue(ws.Cells(row, 2 * c + 2), dr(it.FieldName), it.ItemFormat)
                        End If
                    Next
                    row += 1
                Next
                row += 1
            Next
            Return row - 1
        End Function

        Private Function GridRows(ws As ExcelWorksheet, s As GridSection, row As Integer) As Integer
            Dim cols = s.Columns.Concat(s.DetailColumns).ToList()
            For c = 0 To cols.Count - 1
                SetText(ws.Cells(row, c + 1), cols(c).Caption, True)
                ws.Cells(row, c + 1).Style.Fill.PatternType = Style.ExcelFillStyle.Solid
                ws.Cells(row, c + 1).Style.Fill.BackgroundColor.SetColor(Color.Gainsboro)
                ws.Column(c + 1).Width = Math.Max(ws.Column(c + 1).Width, If(cols(c).Width > 0, cols(c).Width / 6, 20))
            Next
            Dim rows = If(s.Data Is Nothing, New List(Of DataRow), s.Data.Rows.Cast(Of DataRow).ToList())
            For Each dr In rows
                row += 1
                For c = 0 To cols.Count - 1
                    If cols(c).FieldName Is Nothing Then
                        ws.Cells(row, c + 1).Value = cols(c).NullText
                    Else
                        SetValue(ws.Cells(row, c + 1), cols(c).Value(dr), cols(c).ItemFormat)
                    End If
                    ws.Cells(row, c + 1).Style.WrapText = cols(c).ColumnType = Constants.ColumnType.LongString
                Next
            Next
            Return row
        End Function

        Private Sub SetText(cell As ExcelRange, text As String, bold As Boolean, Optional size As Double = 0)
            cell.Value = text
            cell.Style.Font.Bold = bold
            If size > 0 Then cell.Style.Font.Size = CSng(size)
        End Sub

        ''' <summary>
        ''' Numbers and dates stay typed, with the column's format turned into an Excel number format;
        ''' everything else is written as its formatted text.
        ''' </summary>
        Private Sub SetValue(cell As ExcelRange, value As Object, itemFormat As String)
            If value Is Nothing OrElse IsDBNull(value) Then Return
            If Not (ReportFormat.IsNumber(value) OrElse TypeOf value Is Date) Then
                cell.Value = ReportFormat.FormatValue(value, itemFormat)
                Return
            End If
            cell.Value = value
            Dim pattern = If(itemFormat, "").Trim("{"c, "}"c)
            pattern = If(pattern.StartsWith("0:"), pattern.Substring(2), "")
            Dim m = Text.RegularExpressions.Regex.Match(pattern, "^[nNcC](\d)$")
            If m.Success Then pattern = "#,##0" & If(m.Groups(1).Value = "0", "", "." & New String("0"c, CInt(m.Groups(1).Value)))
            If pattern = "" AndAlso TypeOf value Is Date Then pattern = "dd mmm yyyy"
            If pattern <> "" Then cell.Style.Numberformat.Format = pattern
        End Sub

    End Module

End Namespace
