' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Imports CloudStreet.Reporting.Constants
Imports CloudStreet.Reporting.Models
Imports CloudStreet.Reporting.Sections

Namespace CloudStreet.Reporting.Rendering

    ''' <summary>
    ''' Collects a report's sections in order and renders them to PDF (A4 pages) or XLSX.
    ''' </summary>
    Public Class CloudStreetReport
        Friend ReadOnly Sections As New List(Of KeyValuePair(Of Object, SpacerType))
        Friend ReadOnly Data As DataTable
        Friend ReadOnly RunDateTime As Date = Date.Now
        Public ReadOnly Property PageType As PageTypes

        Public Sub New(pageType As PageTypes, Optional dt As DataTable = Nothing)
            Me.PageType = pageType
            Data = dt
        End Sub

        Public Sub AddHeaderSection(header As HeaderProperties)
            Sections.Add(New KeyValuePair(Of Object, SpacerType)(header, SpacerType.None))
        End Sub

        ''' <summary>
        ''' A text block. Unless DoNotMarkForIndex, its text becomes a bookmark of the PDF.
        ''' </summary>
        Public Sub AddTextSection(Optional Text As String = Nothing,
                                  Optional FontSizePoint As Double? = Nothing,
                                  Optional AlignmentH As AlignmentH = Constants.AlignmentH.Left,
                                  Optional BorderType As AbstractBorderType = AbstractBorderType.None_,
                                  Optional Bold As Boolean = False,
                                  Optional Underline As Boolean = False,
                                  Optional Italic As Boolean = False,
                                  Optional Foreground As Color? = Nothing,
                                  Optional Background As Color? = Nothing,
                                  Optional fontType As String = Nothing,
                                  Optional spacerType As SpacerType = SpacerType.Thin,
                                  Optional DoNotMarkForIndex As Boolean = False)
            Sections.Add(New KeyValuePair(Of Object, SpacerType)(New TextSection With {.Text = Text, .Alignment = AlignmentH,
                .Border = BorderType, .Bold = Bold, .Underline = Underline, .Foreground = Foreground, .Background = Background,
                .DoNotMarkForIndex = DoNotMarkForIndex}, spacerType))
        End Sub

        Public Sub AddSection(section As ListSection, Optional spacerType As SpacerType = SpacerType.Normal)
            Sections.Add(New KeyValuePair(Of Object, SpacerType)(section, spacerType))
        End Sub

        Public Sub AddSection(section As GridSection, Optional spacerType As SpacerType = SpacerType.Normal)
            Sections.Add(New KeyValuePair(Of Object, SpacerType)(section, spacerType))
        End Sub

        Friend Function Render(fileType As EmailReportAttachment.FileTypeOption) As Byte()
            If fileType = EmailReportAttachment.FileTypeOption.PDF Then Return New PdfRenderer(Me).Render()
            Return ExcelRenderer.Render(Me)
        End Function

    End Class

End Namespace

Namespace CloudStreet.Reporting

    ''' <summary>
    ''' Value formatting shared by the PDF and XLSX output.
    ''' </summary>
    Friend Module ReportFormat

        Friend Function IsNumber(value As Object) As Boolean
            Return value IsNot Nothing AndAlso Type.GetTypeCode(value.GetType()) >= TypeCode.SByte AndAlso Type.GetTypeCode(value.GetType()) <= TypeCode.Decimal
        End Function

        ''' <summary>
        ''' Empty for Nothing/DBNull, Yes/No for Boolean, else the format ("{0:…}") or a plain text.
        ''' </summary>
        Friend Function FormatValue(value As Object, format As String) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return ""
            If TypeOf value Is Boolean Then Return If(CBool(value), "Yes", "No")
            If Not String.IsNullOrEmpty(format) Then Return String.Format(format, value)
            If TypeOf value Is Date Then Return CDate(value).ToString(If(CDate(value).TimeOfDay.Ticks = 0, "dd MMM yyyy", "dd MMM yyyy HH:mm"))
            Return value.ToString()
        End Function

        ''' <summary>
        ''' A file name with the characters Windows does not allow replaced.
        ''' </summary>
        Friend Function SafeFileName(name As String) As String
            For Each c In "\/:*?""<>|"
                name = If(name, "Report").Replace(c, "_"c)
            Next
            Return name
        End Function

    End Module

End Namespace
