Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Silos.DBScheduleJob
Imports MIRELIA.Common.Helpers

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' One run of a scheduled job: its DBScheduleJob row, its event log record and its result.
''' </summary>
Public Class JobExecution

   ''' <summary>
   ''' The full constructor reads this from the row's JOBID; it is also the fallback job name when
   ''' the row has no JOBNAME.
   ''' </summary>
   Private ReadOnly _jobID As Integer?
   ''' <summary>
   ''' Only the ID-only constructor sets this; CompleteJob uses it as the name when there is neither
   ''' a row name nor a job ID.
   ''' </summary>
   Private ReadOnly _jobDefID As Integer?
   Private ReadOnly _eventType As EventType
   Private ReadOnly _scheduleID As Integer?
   Private ReadOnly _scheduleDateTime As DateTime?
   Private ReadOnly _schedulerName As String
   Private ReadOnly _scheduleName As String
   Private ReadOnly _schedulerID As Integer?

   ''' <summary>
   ''' A new instance, so Result starts as InProgress until it is set.
   ''' </summary>
   Public Property JobExecutionResult As New JobExecutionResult
   ''' <summary>
   ''' Stays Nothing until SaveEventLog succeeds; while it is Nothing, CompleteJob does not complete
   ''' the event log.
   ''' </summary>
   Public Property EventLogID As Integer?
   ''' <summary>
   ''' Nothing after the ID-only constructor. SaveEventLog reads it without a check, so the row must
   ''' be set before that call.
   ''' </summary>
   Public ReadOnly Property DBScheduleJobDataRow As DataRow

   ''' <summary>
   ''' Holds only the IDs, for a run whose DBScheduleJob record could not be loaded.
   ''' </summary>
   Public Sub New(jobID As Integer?, jobDefID As Integer?)
      _jobID = jobID
      _jobDefID = jobDefID
   End Sub

   Public Sub New(eventType As EventType, scheduleID As Integer?, dbScheduleJobDataRow As DataRow, scheduleDateTime As DateTime?, schedulerName As String, scheduleName As String, schedulerID As Integer?)
      _eventType = eventType
      _scheduleID = scheduleID
      Me.DBScheduleJobDataRow = dbScheduleJobDataRow
      ' The row must be given here, because the job ID is read from it straight away.
      _jobID = dbScheduleJobDataRow.Field(Of Integer?)(Fields.JOBID)
      _scheduleDateTime = scheduleDateTime
      _schedulerName = schedulerName
      _scheduleName = scheduleName
      _schedulerID = schedulerID
   End Sub

   ''' <summary>
   ''' Creates the event log record, in progress, and keeps its ID.
   ''' </summary>
   Public Function SaveEventLog() As Boolean
      ' The parameter text and the requesting user come from the schedule row; the other values
      ' are passed through unchanged from the constructor.
      Dim result = APSV.DataLayer.EventLog.Save(Nothing, EventStatus.InProgress, _eventType, _jobID,
                                                DBScheduleJobDataRow.Field(Of String)(Fields.PARAMETERTEXT),
                                                DBScheduleJobDataRow.Field(Of Integer?)(Fields.REQUESTEDBYUID),
                                                _scheduleDateTime, _scheduleID, _schedulerID, _schedulerName, _scheduleName)
      ' ReturnValue is the record's ID; if the save fails, EventLogID keeps its earlier value.
      If result.Success Then EventLogID = result.ReturnValue
      Return EventLogID.HasValue
   End Function

   ''' <summary>
   ''' Emails any outcome other than Completed to the alert address through the given email server,
   ''' then completes the event log record with the outcome.
   ''' </summary>
   Public Sub CompleteJob(remoteServerCacheItem As CacheItem, customJobName As String)
      ' The first available name is used: customJobName, then the row's JOBNAME, then "JobID =
      ' 12", then "JobDefID = 7". With no row and no job ID, that gives "JobDefID = 7".
      Dim jobName = If(customJobName, If(DBScheduleJobDataRow?.Field(Of String)(Fields.JOBNAME), If(_jobID.HasValue, $"JobID = {_jobID}", $"JobDefID = {_jobDefID}")))

      ' Any status other than Completed sends an email, including CompletedWithWarnings, but only
      ' when an alert address is set and the email server lookup succeeded with exactly one row.
      If JobExecutionResult.Result <> EventStatus.Completed AndAlso Not String.IsNullOrEmpty(APSV.AlertEmailAddress) AndAlso
         remoteServerCacheItem IsNot Nothing AndAlso remoteServerCacheItem.Success AndAlso remoteServerCacheItem.IsSingleRow Then
         Dim emailer As New EmailHelper(Nothing, remoteServerCacheItem)
         With emailer
            .Subject = $"{APSV.AppNamespace} Job '{jobName}': {JobExecutionResult.Result}"
            .Body = $"Database: {APSV.DataLayer.DBConnection.AppDbCredentials.Database}{vbNewLine}Job: {jobName}{vbNewLine}Event Log ID: {EventLogID}{vbNewLine}Status: {JobExecutionResult.Result}{vbNewLine}{vbNewLine}{JobExecutionResult.JobErrorMessage}"
            .AddRecipient(APSV.AlertEmailAddress)
         End With
         Dim emailResult = emailer.Send(True, Nothing, 2)
         ' This runs before the event log is completed, so an email failure is included in the
         ' message saved there.
         If emailResult.IsCriticalError Then AddJobErrorMessage(emailResult.CriticalErrorMessage)
      End If

      If EventLogID.HasValue Then
         ' Saves the final status and the error message accumulated so far.
         Dim result = APSV.DataLayer.EventLog_Complete.Execute(EventLogID, JobExecutionResult.Result, JobExecutionResult.JobErrorMessage)
         ' A failure here is added only to the in-memory result, since the event log has already
         ' been written.
         If Not result.Success Then AddJobErrorMessage(result.ExtendedErrorMessage)
      End If
   End Sub

   Private Sub AddJobErrorMessage(errorMessage As String)
      ' Trim removes the leading newline when the message was empty: Nothing plus "x" becomes "x".
      JobExecutionResult.JobErrorMessage = $"{JobExecutionResult.JobErrorMessage}{vbNewLine}{errorMessage}".Trim
   End Sub

End Class
End Namespace
