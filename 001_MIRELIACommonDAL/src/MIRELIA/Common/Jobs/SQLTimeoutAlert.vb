' Runs a scheduled job that reads one row of timeout-alert settings, logs the alert text and the
' timeout summary lines for the period that row gives, and, when the row flags an alert, may raise
' the Azure database level and emails the summary to the alert recipient list. Execute drives the
' whole path and loads every cache item. SendEmail only builds and sends the message from data
' Execute has already loaded. Progress goes through AddInfo and AddError from BaseJob, so the job
' log shows the same lines the email carries.
Imports MIRELIA.Common.DAL
Imports System.Text
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Jobs.Models
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Jobs

    Public Class SQLTimeoutAlert
        Inherits BaseJob

        Public Sub New(jobExecution As JobExecution)
            MyBase.New(jobExecution)
        End Sub

        ''' <summary>
        ''' Returns the completion result in two cases: when there is no settings row, and after a
        ''' normal run. It returns an error result on a failed settings or recipient read, a
        ''' settings result with more than one row, or a critical send failure.
        ''' </summary>
        Public Overrides Function Execute() As JobExecutionResult

            Dim cacheItem As CacheItem

            Dim timeoutAlertTextHelper = APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.Get()
            If Not timeoutAlertTextHelper.Success Then Return Error_JobExecutionResult(timeoutAlertTextHelper)

            ' An empty settings result means no alert is due, so the job completes without logging
            ' anything. More than one row is an error because only row 0 is read below.
            If timeoutAlertTextHelper.IsEmpty Then Return JobCompletionResult
            If Not timeoutAlertTextHelper.IsSingleRow Then Return Error_JobExecutionResult(timeoutAlertTextHelper, True)

            Dim timeOutAlertText = timeoutAlertTextHelper.Data.Rows(0).Field(Of String)(ErrorLog_SQLTimeoutAlertText.Fields.TIMEOUTALERTTEXT)
            Dim fromDateTime = timeoutAlertTextHelper.Data.Rows(0).Field(Of DateTime)(ErrorLog_SQLTimeoutAlertText.Fields.FROMDATETIME)
            Dim toDateTime = timeoutAlertTextHelper.Data.Rows(0).Field(Of DateTime)(ErrorLog_SQLTimeoutAlertText.Fields.TODATETIME)
            Dim isAlert = timeoutAlertTextHelper.Data.Rows(0).Field(Of Boolean)(ErrorLog_SQLTimeoutAlertText.Fields.ISALERT)
            Dim isAutoSQLTimeoutAzureLevel = timeoutAlertTextHelper.Data.Rows(0).Field(Of Boolean)(ErrorLog_SQLTimeoutAlertText.Fields.ISAUTOSQLTIMEOUTAZURELEVEL)

            AddInfo(timeOutAlertText, IncludeTime:=True)

            ' The from and to datetimes read from the settings row set the period whose timeouts
            ' are listed.
            Dim errorLog_SQLTimeoutListCacheItem = APSV.DataLayer.ErrorLog_SQLTimeoutList.Get(fromDateTime, toDateTime)
            If Not errorLog_SQLTimeoutListCacheItem.Success Then AddError(errorLog_SQLTimeoutListCacheItem.ExtendedErrorMessage)

            For Each dr As DataRow In errorLog_SQLTimeoutListCacheItem.Data.Rows
                AddInfo(dr.Field(Of String)(ErrorLog_SQLTimeoutList.Fields.EVENTNAMECOUNT))
            Next

            If isAlert Then

                ' The Azure level changes only when the settings row asks for it and the target
                ' database service reports Azure. A critical error here is logged but does not
                ' stop the email.
                If isAutoSQLTimeoutAzureLevel AndAlso _toAppDbService.IsAzure Then
                    Dim helper = New JobHelper(_jobExecution.DBScheduleJobDataRow, _fromDatabase, _toDatabase, _toAppDbService)

                    Dim result = helper.SetAzureLevel(True, AddressOf AddInfo)
                    If result.IsCriticalError Then
                        AddError(result.CriticalErrorMessage)
                    End If
                End If

                ''the db timeout check routine will call the automated increase and decrease of the azure dtu resourec limits

                cacheItem = APSV.DataLayer.Config_SMSAlertRecipientList.Get
                ' A failed recipient read ends the job with an error before any email is
                ' attempted.
                If Not cacheItem.Success Then Return Error_JobExecutionResult(cacheItem)

                Dim helperResult As JobHelperResult
                helperResult = SendEmail(cacheItem, errorLog_SQLTimeoutListCacheItem, timeOutAlertText)
                If helperResult.IsCriticalError Then Return Error_JobExecutionResult(helperResult)

                ' Recipients are logged only after SendEmail returned without a critical error,
                ' one line per recipient row.
                AddInfo("", True)
                For Each _dr As DataRow In cacheItem.Data.Rows
                    AddInfo($"Emailed {_dr.Field(Of String)(Config_SMSAlertRecipientList.Fields.EMAILADDRESS)}")
                Next

            End If

            Return JobCompletionResult

        End Function

        ''' <summary>
        ''' The body is the alert text, a blank line, then one line per timeout summary row, in the
        ''' same order Execute logged them.
        ''' </summary>
        Private Function SendEmail(config_SMSAlertRecipientListCacheItem As CacheItem,
                                   errorLog_SQLTimeoutListCacheItem As CacheItem,
                                   timeOutAlertText As String) As JobHelperResult

            Dim sb As New StringBuilder()
            sb.AppendLine(timeOutAlertText)
            sb.AppendLine()

            For Each dr As DataRow In errorLog_SQLTimeoutListCacheItem.Data.Rows
                sb.AppendLine(dr.Field(Of String)(ErrorLog_SQLTimeoutList.Fields.EVENTNAMECOUNT))
            Next

            Dim emailer = New EmailHelper(DAL.Constants.Enums.RemoteServer.MainEmail)
            With emailer
                .Subject = $"SQL Timeout Alert for {APSV.AppNamespace}"
                .Body = sb.ToString
                .AddRecipientData(config_SMSAlertRecipientListCacheItem, Config_SMSAlertRecipientList.Fields.EMAILADDRESS, Config_SMSAlertRecipientList.Fields.DISPLAYNAME, Nothing, Nothing)
            End With

            ' The send result goes back to Execute, which turns a critical error into a failed
            ' job.
            Return emailer.Send(True, Nothing, 2)

        End Function

    End Class

End Namespace
