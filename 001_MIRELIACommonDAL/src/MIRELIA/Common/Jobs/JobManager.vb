' Runs one scheduled job from start to finish. It loads the DBScheduleJob row, by job ID or by
' definition ID, and the main email RemoteServer record. It then builds a JobExecution from the
' row and saves its event log. Next it picks a BaseJob subclass from the row's operation subtype,
' or from its job ID for one subtype, and runs it through TryExecute. Failed checks and exceptions
' from creating or running the job are stored in the JobExecutionResult as
' AbortedWithCriticalError rather than thrown. After that, CompleteJob receives the email server
' record and the result is returned.
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos.DBScheduleJob
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Jobs.Models

Namespace Global.MIRELIA.Common.Jobs
Public Class JobManager
   Public Shared Function Execute(Optional jobID As Integer? = Nothing,
                                  Optional jobDefID As Integer? = Nothing,
                                  Optional scheduleID As Integer? = Nothing,
                                  Optional schedulerID As Integer? = Nothing,
                                  Optional scheduleDateTime As DateTime? = Nothing,
                                  Optional schedulerName As String = Nothing,
                                  Optional scheduleName As String = Nothing,
                                  Optional parameterText As String = Nothing,
                                  Optional localUserID As Integer? = Nothing) As JobExecutionResult

      Dim job As BaseJob = Nothing
      Dim cacheItem As CacheItem
      ' This first JobExecution only carries the error result for the early-failure branches; once
      ' the row is found it is replaced by one built from that row.
      Dim jobExecution As New JobExecution(jobID, jobDefID)

      'Get the DBScheduleJob Record
      If jobID Is Nothing Then
         ' jobID wins when both IDs are given; jobDefID is only the lookup key when jobID is
         ' Nothing.
         cacheItem = APSV.DataLayer.DBScheduleJob.Get(False, jobDefID, Nothing, Nothing)
      Else
         cacheItem = APSV.DataLayer.DBScheduleJob.Get(False, Nothing, jobID, Nothing)
      End If

      'Get the related RemoteServer record (for email config)
      Dim remoteServerCacheItem As CacheItem = APSV.DataLayer.RemoteServer.Get(Enums.RemoteServer.MainEmail, Nothing)

      ' The email server is checked before the job record, so when both lookups fail the error
      ' reported is the email server's.
      If remoteServerCacheItem.Success = False Then
         jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
         jobExecution.JobExecutionResult.JobErrorMessage = remoteServerCacheItem.ExtendedErrorMessage

      ElseIf remoteServerCacheItem.IsSingleRow = False Then
         jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
         jobExecution.JobExecutionResult.JobErrorMessage = "The Email Remote Server record could not be found"

      ElseIf cacheItem.Success = False Then
         jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
         jobExecution.JobExecutionResult.JobErrorMessage = cacheItem.ExtendedErrorMessage

      ElseIf cacheItem.IsSingleRow = False Then
         jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
         ' The message names whichever key drove the lookup, e.g. jobID = 12 gives "JobID = 12",
         ' and names the application database in upper case.
         jobExecution.JobExecutionResult.JobErrorMessage =
            $"The DBScheduleJob record for {If(jobID IsNot Nothing, $"JobID = {jobID}", $"JobDefID = {jobDefID}")} could not be found, please deploy {APSV.DataLayer.DBConnection.AppDbCredentials.Database.ToUpper()} Schedules"

      Else
         Dim dr = cacheItem.Data.Rows(0)
         ' The caller's user and parameter text overwrite the fetched row's values before the
         ' JobExecution is built from that row, so the job sees the overrides; passing Nothing
         ' keeps the stored value.
         If localUserID IsNot Nothing Then dr.SetField(Fields.REQUESTEDBYUID, localUserID)
         If parameterText IsNot Nothing Then dr.SetField(Fields.PARAMETERTEXT, parameterText)

         Dim isImmediate As Boolean = dr.Field(Of Boolean)(Fields.ISIMMEDIATE)

         'Recreate with The populated JobExecution.EventLogID
         Dim jobEventType As EventType
         ' Precedence is schedule, then the immediate flag, then a local user, else flagged; e.g.
         ' scheduleID = 5 with localUserID = 7 still gives Schedule, and an immediate row with a
         ' local user gives Immediate.
         If scheduleID IsNot Nothing Then
            jobEventType = EventType.Schedule
         ElseIf isImmediate Then
            jobEventType = EventType.Immediate
         ElseIf localUserID IsNot Nothing Then
            jobEventType = EventType.Local
         Else
            jobEventType = EventType.Flagged
         End If

         jobExecution = New JobExecution(jobEventType, scheduleID, dr, scheduleDateTime, schedulerName, scheduleName, schedulerID)

         'Write this early
         If jobExecution.SaveEventLog() = False Then
            jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
            jobExecution.JobExecutionResult.JobErrorMessage = $"{"An error occurred while"} creating the Event Log record for JobID = {dr.Field(Of Integer?)(Fields.JOBID)}"
         Else
            ' The Try covers both constructing and running the job, so an exception from either
            ' becomes a critical-error result instead of escaping Execute.
            Try
               ' The operation subtype picks the job class; a null subtype matches no Case and
               ' falls to Case Else.
               Select Case dr.Field(Of Integer?)(Fields.OPERATIONSUBTYPEID)

                  Case 30
                     job = New BakBackup(jobExecution)

                  Case 33
                     job = New ManageBackups(jobExecution)

                  Case 46
                     job = New BackupToBlob(jobExecution)

                  Case 49
                     job = New ManageBlobBackups(jobExecution)

                  Case 45
                     job = New SecurityRefresh(jobExecution)

                  Case 57
                     job = New SQLTimeoutAlert(jobExecution)

                  Case 54
                     ' For this subtype the class is chosen by the row's JobID, with several IDs
                     ' mapping to the same class; an unrecognised ID leaves job as Nothing, so
                     ' nothing runs and the error set here is kept.
                     Select Case dr.Field(Of Integer?)(Fields.JOBID)
                        Case 1905
                           job = New Address_DeleteOrphans(jobExecution)
                        Case 2245
                           job = New DBUser_DeleteIsNotVerified(jobExecution)
                        Case 1665
                           job = New ErrorLog_Overnight(jobExecution)
                        Case 851
                           job = New ErrorLog_Retry(jobExecution)
                        Case 1666
                           job = New EventLog_Overnight(jobExecution)
                        Case 1667
                           job = New LoginSession_Overnight(jobExecution)
                        Case 1944
                           job = New Overnight(jobExecution)
                        Case 441
                           job = New RefreshIndexes(jobExecution)
                        Case 1960
                           job = New Address_DeleteOrphans(jobExecution)
                        Case 2247
                           job = New DBUser_DeleteIsNotVerified(jobExecution)
                        Case 1957
                           job = New ErrorLog_Overnight(jobExecution)
                        Case 1955
                           job = New ErrorLog_Retry(jobExecution)
                        Case 1958
                           job = New EventLog_Overnight(jobExecution)
                        Case 1959
                           job = New LoginSession_Overnight(jobExecution)
                        Case 1961
                           job = New Overnight(jobExecution)
                        Case 1954
                           job = New RefreshIndexes(jobExecution)
                        Case 1906
                           job = New Address_DeleteOrphans(jobExecution)
                        Case 2246
                           job = New DBUser_DeleteIsNotVerified(jobExecution)
                        Case 1870
                           job = New ErrorLog_Overnight(jobExecution)
                        Case 1716
                           job = New ErrorLog_Retry(jobExecution)
                        Case 1871
                           job = New EventLog_Overnight(jobExecution)
                        Case 1872
                           job = New LoginSession_Overnight(jobExecution)
                        Case 1945
                           job = New Overnight(jobExecution)
                        Case 1712
                           job = New RefreshIndexes(jobExecution)
                        Case Else
                           jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                           jobExecution.JobExecutionResult.JobErrorMessage = $"The Exec Proc Job '{dr.Field(Of String)(Fields.JOBNAME)}' was not recognised by the Job Manager"
                     End Select

                  Case 27
                     Select Case dr.Field(Of Integer?)(Fields.JOBID)
                        Case Else
                           jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                           jobExecution.JobExecutionResult.JobErrorMessage = $"The Custom Job '{dr.Field(Of String)(Fields.JOBNAME)}' was not recognised by the Job Manager"
                     End Select

                  Case Else
                     jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
                     jobExecution.JobExecutionResult.JobErrorMessage = $"The Job '{dr.Field(Of String)(Fields.JOBNAME)}' was not recognised by the Job Manager"

               End Select

               ' TryExecute receives the event log ID saved above, and the result it returns
               ' replaces the one held by jobExecution; when no job was chosen, the error set by
               ' the Case Else stays.
               If job IsNot Nothing Then jobExecution.JobExecutionResult = job.TryExecute(jobExecution.EventLogID)
            Catch ex As Exception
               ' Only the exception's message is kept, placed after two line breaks.
               jobExecution.JobExecutionResult.Result = EventStatus.AbortedWithCriticalError
               jobExecution.JobExecutionResult.JobErrorMessage = $"{"An error occurred while"} executing the Job:{vbCrLf}{vbCrLf}{ex.Message}"
            Finally
               'Release any AppDbService that may be associated with the job
               If job IsNot Nothing Then job.ClearAppDbService()
            End Try
         End If
      End If

      ' CompleteJob is reached on the early-failure branches too, with the email server record;
      ' the custom job name is passed only when a job object was created, and job is released
      ' before the result is returned.
      jobExecution.CompleteJob(remoteServerCacheItem, If(job Is Nothing, Nothing, job.CustomJobName))
      job = Nothing
      Return jobExecution.JobExecutionResult
   End Function

End Class
End Namespace
