' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Models
Imports CloudStreet.Reporting.Sections

Namespace CloudStreet.Reporting.Rendering

    ''' <summary>
    ''' Lays a report out on A4 pages with PDFsharp: the header on each page, the sections in order,
    ''' and a footer with the run date and page numbers.
    ''' </summary>
    Friend Class PdfRenderer
        Private Const MARGIN As Double = 28
        Private Const FOOTER_HEIGHT As Double = 16
        Private ReadOnly _report As CloudStreetReport
        Private ReadOnly _doc As New PdfDocument()
        Private ReadOnly _pageWidth, _pageHeight As Double
        Private _page As PdfPage
        Private _gfx As XGraphics
        Private _header As HeaderProperties
        Private _y As Double

        Friend Sub New(report As CloudStreetReport)
            ReportFontResolver.Register()
            _report = report
            _pageWidth = If(report.PageType = PageTypes.A4_Landscape, 842, 595)
            _pageHeight = If(report.PageType = PageTypes.A4_Landscape, 595, 842)
        End Sub

        Private ReadOnly Property Left As Double
            Get
                Return MARGIN
            End Get
        End Property

        Private ReadOnly Property Width As Double
            Get
                Return _pageWidth - 2 * MARGIN
            End Get
        End Property

        Private ReadOnly Property Bottom As Double
            Get
                Return _pageHeight - MARGIN - FOOTER_HEIGHT
            End Get
        End Property

        Friend Function Render() As Byte()
            NewPage()
            For Each s In _report.Sections
                If TypeOf s.Key Is HeaderProperties Then
                    _header = DirectCast(s.Key, HeaderProperties)
                    DrawHeader()
                ElseIf TypeOf s.Key Is TextSection Then
                    DrawText(DirectCast(s.Key, TextSection))
                ElseIf TypeOf s.Key Is ListSection Then
                    DrawList(DirectCast(s.Key, ListSection))
                Else
                    DrawGrid(DirectCast(s.Key, GridSection))
                End If
                _y += {0, 3, 6, 10, 16}(Math.Max(0, Math.Min(4, CInt(s.Value))))
            Next
            _gfx.Dispose()
            DrawFooters()
            Using ms As New MemoryStream()
                _doc.Save(ms, False)
                Return ms.ToArray()
            End Using
        End Function

#Region " pages, header and footer "

        Private Sub NewPage()
            If _gfx IsNot Nothing Then _gfx.Dispose()
            _page = _doc.AddPage()
            _page.Width = XUnit.FromPoint(_pageWidth)
            _page.Height = XUnit.FromPoint(_pageHeight)
            _gfx = XGraphics.FromPdfPage(_page)
            _y = MARGIN
            If _header IsNot Nothing Then DrawHeader()
        End Sub

        Private Sub DrawHeader()
            Dim h = _header
            Dim top = _y, x = Left, logoBottom = _y
            If h.Logo IsNot Nothing Then
                Dim ms As New MemoryStream()
                h.Logo.Save(ms, Imaging.ImageFormat.Png)
                ms.Position = 0
                Dim img = XImage.FromStream(ms)
                Dim ih = 40 * CDbl(If(h.LogoScaleFactor > 0, h.LogoScaleFactor, 1D))
                Dim iw = ih * img.PixelWidth / Math.Max(1, img.PixelHeight)
                _gfx.DrawImage(img, x, top, iw, ih)
                x += iw + 10
                logoBottom = top + ih
            End If
            Dim y = top
            y += DrawLines(h.TitleText, Font(If(h.TitleFontSize, 13), True), XBrushes.Black, x, y, Left + Width - x, AlignmentH.Left)
            y += DrawLines(h.SubTitleText, Font(If(h.SubTitleFontSize, 10)), XBrushes.Black, x, y, Left + Width - x, AlignmentH.Left)
            y = Math.Max(y, logoBottom) + 4
            Dim leftWidth As Double = If(h.LeftColumnWidth, 200)
            Dim leftH = DrawLines(h.LeftText, Font(If(h.LeftFontSize, 9)), XBrushes.Black, Left, y, leftWidth, AlignmentH.Left)
            Dim rightH = DrawLines(h.RightText, Font(If(h.RightFontSize, 9)), XBrushes.Black, Left + leftWidth, y, Width - leftWidth, AlignmentH.Right)
            y += Math.Max(leftH, rightH) + 2
            _gfx.DrawLine(XPens.Gray, Left, y, Left + Width, y)
            _y = y + 8
        End Sub

        Private Sub DrawFooters()
            Dim f = Font(7)
            For i = 0 To _doc.PageCount - 1
                Using g = XGraphics.FromPdfPage(_doc.Pages(i), XGraphicsPdfPageOptions.Append)
                    Dim y = _pageHeight - MARGIN - FOOTER_HEIGHT + 4
                    g.DrawLine(XPens.Gray, Left, y, Left + Width, y)
                    Dim r As New XRect(Left, y + 2, Width, 10)
                    g.DrawString($"Run: {_report.RunDateTime:dd MMM yyyy HH:mm}", f, XBrushes.Black, r, XStringFormats.TopLeft)
                    g.DrawString($"Page {i + 1} of {_doc.PageCount}", f, XBrushes.Black, r, XStringFormats.TopRight)
                End Using
            Next
        End Sub

#End Region

#Region " text section "

        Private Sub DrawText(t As TextSection)
            Dim f = Font(10, t.Bold)
            Dim lines = Wrap(t.Text, f, Width - 8)
            Dim h = lines.Count * LineHeight(f) + 6
            If _y + h > Bottom Then NewPage()
            If t.Background.HasValue Then _gfx.DrawRectangle(Brush(t.Background), Left, _y, Width, h)
            DrawLines(lines, f, Brush(t.Foreground), Left + 4, _y + 3, Width - 8, t.Alignment, t.Underline)
            DrawBorder(t.Border, Left, _y, Width, h)
            If Not t.DoNotMarkForIndex AndAlso Not String.IsNullOrWhiteSpace(t.Text) Then _doc.Outlines.Add(t.Text, _page, True)
            _y += h
        End Sub

#End Region

#Region " list section "

        Private Sub DrawList(s As ListSection)
            For Each dr In s.Records
                Dim h = ListRecord(s, dr, _y, False)
                If _y + h > Bottom Then NewPage()
                ListRecord(s, dr, _y, True)
                _y += h
            Next
        End Sub

        ''' <summary>
        ''' Measures (and with draw, draws) one record of a list section at top; returns its height.
        ''' </summary>
        Private Function ListRecord(s As ListSection, dr As DataRow, top As Double, draw As Boolean) As Double
            Dim cols = s.Columns
            Dim fixedWidth = cols.Sum(Function(c) c.PaddingL + c.Width + c.MarginR + If(c.WidthValue, 0))
            Dim unsized = cols.LongCount(Function(c) Not c.WidthValue.HasValue)
            Dim share = If(unsized = 0, 0, Math.Max(40, (Width - fixedWidth) / unsized))
            Dim valueWidths = cols.Select(Function(c) CDbl(If(c.WidthValue, share))).ToList()
            Dim x = Left, height = 0.0
            For i = 0 To cols.Count - 1
                Dim c = cols(i)
                Dim y = top + 2
                For Each it In c.Items
                    Dim raw As Object = If(it.FieldName Is Nothing OrElse dr Is Nothing, Nothing, dr(it.FieldName))
                    If Not it.ShowIfZero AndAlso ReportFormat.IsNumber(raw) AndAlso CDec(raw) = 0 Then Continue For
                    Dim value = If(it.StaticText, ReportFormat.FormatValue(raw, it.ItemFormat))
                    Dim lf = Font(s.FontSize, it.BoldLabel)
                    Dim vf = Font(s.FontSize, it.Bold, it.Italic)
                    Dim below = it.LineBreak.HasValue OrElse
                        (Not it.FixedWidthColumn AndAlso _gfx.MeasureString(If(it.Label, ""), lf).Width > c.Width)
                    Dim labelLines = If(it.FixedWidthColumn, Wrap(it.Label, lf, c.Width), New List(Of String) From {If(it.Label, "")})
                    If below AndAlso String.IsNullOrEmpty(it.Label) Then labelLines.Clear()
                    Dim vx = x + c.PaddingL + If(below, 0, c.Width)
                    Dim vw = If(below, c.Width, 0) + valueWidths(i)
                    Dim valueLines = Wrap(value, vf, vw)
                    Dim lh = LineHeight(vf)
                    Dim valueTop = y + If(below, labelLines.Count * lh, 0)
                    Dim h = Math.Max(If(below, labelLines.Count + valueLines.Count, Math.Max(labelLines.Count, valueLines.Count)), it.Lines) * lh
                    If draw Then
                        DrawLines(labelLines, lf, XBrushes.Black, x + c.PaddingL, y, c.Width, AlignmentH.Left)
                        DrawLines(valueLines, vf, XBrushes.Black, vx, valueTop, vw, If(it.LineBreak, AlignmentH.Left))
                    End If
                    y += h
                Next
                height = Math.Max(height, y - top)
                x += c.PaddingL + c.Width + valueWidths(i) + c.MarginR
            Next
            height = Math.Max(height + 2, s.RecordHeight)
            If draw Then
                If s.BorderTop <> BorderType.None Then _gfx.DrawLine(XPens.Black, Left, top, Left + Width, top)
                If s.BorderBottom <> BorderType.None Then _gfx.DrawLine(XPens.Black, Left, top + height, Left + Width, top + height)
                If s.BorderTop = BorderType.TopLeftRightBottom OrElse s.BorderBottom = BorderType.TopLeftRightBottom Then
                    _gfx.DrawLine(XPens.Black, Left, top, Left, top + height)
                    _gfx.DrawLine(XPens.Black, Left + Width, top, Left + Width, top + height)
                End If
            End If
            Return height
        End Function

#End Region

#Region " grid section "

        Private Sub DrawGrid(s As GridSection)
            Dim cols = s.Columns
            Dim sized = cols.Sum(Function(c) c.Width)
            Dim unsized = cols.LongCount(Function(c) c.Width <= 0)
            Dim unsizedWidth = If(unsized > 0 AndAlso sized + 60 * unsized <= Width, (Width - sized) / Math.Max(1, unsized), 100)
            Dim total = sized + unsized * unsizedWidth
            Dim scale = If(total > Width, Width / total, 1)
            Dim widths = cols.Select(Function(c) If(c.Width > 0, c.Width, unsizedWidth) * scale).ToArray()
            Dim rows = If(s.Data Is Nothing, New List(Of DataRow), s.Data.Rows.Cast(Of DataRow).ToList())
            Dim header = cols.Select(Function(c) c.Caption).ToArray()

            If Not s.HideHeader Then GridLine(s, header, widths, True)
            For Each dr In rows
                Dim cells = cols.Select(Function(c) c.Text(dr)).ToArray()
                If _y + GridLine(s, cells, widths, False, False) > Bottom Then
                    NewPage()
                    If Not s.HideHeader Then GridLine(s, header, widths, True)
                End If
                GridLine(s, cells, widths, False)
                For Each d In s.DetailColumns
                    Dim f = Font(s.FontSize)
                    Dim text = (If(d.Caption = "", "", d.Caption & " ") & d.Text(dr)).Trim()
                    Dim lines = Wrap(text, f, Width - 6)
                    Dim h = lines.Count * LineHeight(f) + 4
                    If _y + h > Bottom Then NewPage()
                    DrawLines(lines, f, XBrushes.Black, Left + 3, _y + 2, Width - 6, AlignmentH.Left)
                    If s.SubType = ListSubTypes.GridLines_Horizontal Then _gfx.DrawLine(XPens.LightGray, Left, _y + h, Left + Width, _y + h)
                    _y += h
                Next
            Next
        End Sub

        ''' <summary>
        ''' Measures (and with draw, draws) one grid line at _y, the header line when isHeader.
        ''' A drawn line moves _y down. Returns the line's height.
        ''' </summary>
        Private Function GridLine(s As GridSection, cells As String(), widths As Double(), isHeader As Boolean, Optional draw As Boolean = True) As Double
            Dim cols = s.Columns
            Dim f = Font(s.FontSize, isHeader)
            Dim lines = cols.Select(Function(c, i) Wrap(cells(i), f, widths(i) - 4)).ToArray()
            Dim h = If(cols.Count = 0, 0, lines.Max(Function(l) l.Count) * LineHeight(f)) + 4
            If Not draw Then Return h
            Dim x = Left
            For i = 0 To cols.Count - 1
                If isHeader Then _gfx.DrawRectangle(XBrushes.Gainsboro, x, _y, widths(i), h)
                DrawLines(lines(i), f, XBrushes.Black, x + 2, _y + 2, widths(i) - 4, If(isHeader, cols(i).AlignmentHeader, cols(i).AlignmentCell))
                DrawBorder(s.Border, x, _y, widths(i), h)
                x += widths(i)
            Next
            If s.SubType = ListSubTypes.GridLines_Horizontal Then _gfx.DrawLine(XPens.LightGray, Left, _y + h, x, _y + h)
            _y += h
            Return h
        End Function

#End Region

#Region " drawing helpers "

        Private Shared Function Font(size As Double, Optional bold As Boolean = False, Optional italic As Boolean = False) As XFont
            Dim style = If(bold, XFontStyleEx.Bold, XFontStyleEx.Regular) Or If(italic, XFontStyleEx.Italic, XFontStyleEx.Regular)
            Return New XFont(ReportFontResolver.FAMILY, size, style)
        End Function

        Private Shared Function Brush(colour As Color?) As XBrush
            Return If(colour.HasValue, New XSolidBrush(XColor.FromArgb(colour.Value.ToArgb())), XBrushes.Black)
        End Function

        Private Shared Function LineHeight(f As XFont) As Double
            Return f.Size * 1.25
        End Function

        ''' <summary>
        ''' Lines around a cell: a whole box for Grid, top/left/right for TopLeftRightBorders.
        ''' </summary>
        Private Sub DrawBorder(border As AbstractBorderType, x As Double, y As Double, w As Double, h As Double)
            If border = AbstractBorderType.None_ Then Return
            _gfx.DrawLine(XPens.Black, x, y, x, y + h)
            _gfx.DrawLine(XPens.Black, x, y, x + w, y)
            _gfx.DrawLine(XPens.Black, x + w, y, x + w, y + h)
            If border = AbstractBorderType.Grid Then _gfx.DrawLine(XPens.Black, x, y + h, x + w, y + h)
        End Sub

        ''' <summary>
        ''' Splits text into lines that fit width, keeping its own line breaks.
        ''' </summary>
        Private Function Wrap(text As String, f As XFont, width As Double) As List(Of String)
            Dim ret As New List(Of String)
            If String.IsNullOrEmpty(text) Then Return ret
            For Each para In text.Replace(vbCr, "").Split(ChrW(10))
                Dim line = ""
                For Each word In para.Split(" "c)
                    Dim candidate = If(line = "", word, line & " " & word)
                    If line <> "" AndAlso _gfx.MeasureString(candidate, f).Width > width Then
                        ret.Add(line)
                        line = word
                    Else
                        line = candidate
                    End If
                Next
                ret.Add(line)
            Next
            Return ret
        End Function

        Private Function DrawLines(text As String, f As XFont, b As XBrush, x As Double, y As Double, w As Double, align As AlignmentH) As Double
            Dim lines = Wrap(text, f, w)
            DrawLines(lines, f, b, x, y, w, align)
            Return lines.Count * LineHeight(f)
        End Function

        Private Sub DrawLines(lines As List(Of String), f As XFont, b As XBrush, x As Double, y As Double, w As Double, align As AlignmentH, Optional underline As Boolean = False)
            Dim format = If(align = AlignmentH.Center, XStringFormats.TopCenter, If(align = AlignmentH.Right, XStringFormats.TopRight, XStringFormats.TopLeft))
            For Each line In lines
                _gfx.DrawString(line, f, b, New XRect(x, y, w, LineHeight(f)), format)
                If underline AndAlso line <> "" Then
                    Dim lw = _gfx.MeasureString(line, f).Width
                    Dim lx = If(align = AlignmentH.Center, x + (w - lw) / 2, If(align = AlignmentH.Right, x + w - lw, x))
                    _gfx.DrawLine(New XPen(XColors.Black, 0.5), lx, y + f.Size * 1.1, lx + lw, y + f.Size * 1.1)
                End If
                y += LineHeight(f)
            Next
        End Sub

#End Region

    End Class

End Namespace
