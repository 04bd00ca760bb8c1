' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Imports System.IO
Imports CloudStreet.Reporting.Interfaces

Namespace CloudStreet.Reporting

    ''' <summary>
    ''' A report rendered for an e-mail: its file name (DocumentFileName plus extension) and bytes.
    ''' The report is generated and rendered when this is made.
    ''' </summary>
    Public Class EmailReportAttachment
        Public Enum FileTypeOption
            PDF
            XLSX
        End Enum

        Public ReadOnly Property FileName As String
        Public ReadOnly Property ByteData As Byte()

        ''' <summary>
        ''' A new stream over ByteData on each read, so each mail message may own and close its own.
        ''' </summary>
        Public ReadOnly Property MemoryStream As MemoryStream
            Get
                Return New MemoryStream(ByteData, False)
            End Get
        End Property

        Public Sub New(report As IReport, fileType As FileTypeOption)
            ByteData = report.GenerateReport().Render(fileType)
            FileName = ReportFormat.SafeFileName(report.DocumentFileName) & If(fileType = FileTypeOption.PDF, ".pdf", ".xlsx")
        End Sub
    End Class

End Namespace
