' Stand-in for the outside reporting framework (CloudStreet.Reporting), see README.
Imports System.IO
Imports CloudStreet.Reporting.Interfaces

Namespace CloudStreet.Reporting.Helpers

    ''' <summary>
    ''' Renders a report to a file in the temp folder and opens it with the system's program for that
    ''' file type. A failure returns False with its reason in ErrorMessage.
    ''' </summary>
    Public Class ReportHelper
        Private ReadOnly _report As IReport
        Public Property ErrorMessage As String

        Public Sub New(report As IReport)
            _report = report
        End Sub

        Public Function OpenAsPDF(Optional fileName As String = Nothing, Optional folder As String = Nothing) As Boolean
            Return Open(EmailReportAttachment.FileTypeOption.PDF)
        End Function

        Public Function OpenAsExcel(Optional fileName As String = Nothing, Optional folder As String = Nothing) As Boolean
            Return Open(EmailReportAttachment.FileTypeOption.XLSX)
        End Function

        Private Function Open(fileType As EmailReportAttachment.FileTypeOption) As Boolean
            Dim filePath As String = Nothing
            Try
                Dim rendered As New EmailReportAttachment(_report, fileType)
                filePath = Path.Combine(Path.GetTempPath(), rendered.FileName)
                File.WriteAllBytes(filePath, rendered.ByteData)
                WinForms.Helpers.MainFormHelpers.ViewItem(filePath)
                ErrorMessage = Nothing
                Return True
            Catch ex As Exception
                ErrorMessage = If(filePath Is Nothing OrElse Not File.Exists(filePath),
                    $"The report could not be created: {ex.Message}",
                    $"The report was saved as {filePath} but could not be opened: {ex.Message}")
                Return False
            End Try
        End Function
    End Class

End Namespace
