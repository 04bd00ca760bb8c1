Imports System.Text
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' Base of every job JobManager runs. A job logs through AddInfo, AddWarning and AddError, and
''' returns JobCompletionResult when it finishes or Error_JobExecutionResult when it aborts. The log
''' is saved as the notes of the job's event log.
''' </summary>
Public MustInherit Class BaseJob

   Protected _jobExecution As JobExecution
   Protected _toAppDbService As AppDBService
   Protected _fromDatabase As AppDBCredentials
   Protected _toDatabase As AppDBCredentials

   Private ReadOnly _notes As New StringBuilder
   Private ReadOnly _errors As New List(Of String)
   Private _hasWarning As Boolean

   ''' <summary>
   ''' Set by a job whose outcome should be reported under another name than its JOBNAME.
   ''' </summary>
   Public Property CustomJobName As String

   Public Sub New(jobExecution As JobExecution)
      _jobExecution = jobExecution
      'The schedule is deployed into the database the job works on
      _toAppDbService = APSV.DataLayer
      _toDatabase = _toAppDbService.DBConnection.AppDbCredentials
      _fromDatabase = _toDatabase
   End Sub

   Public MustOverride Function Execute() As JobExecutionResult

   ''' <summary>
   ''' Runs Execute, turning an unhandled exception into an aborted result, then saves the log as
   ''' the notes of the event log.
   ''' </summary>
   Public Function TryExecute(eventLogID As Integer?) As JobExecutionResult
      Dim result As JobExecutionResult
      Try
         result = Execute()
      Catch ex As Exception
         result = JobError($"{"An error occurred while"} executing the Job:{vbCrLf}{vbCrLf}{ex.Message}")
      End Try

      Dim notesResult = APSV.DataLayer.EventLog_Notes.Save(eventLogID, _notes.ToString)
      If Not notesResult.Success Then result.JobErrorMessage = $"{result.JobErrorMessage}{vbCrLf}{notesResult.ExtendedErrorMessage}".Trim
      Return result
   End Function

   ''' <summary>
   ''' Releases the AppDbService the job worked with.
   ''' </summary>
   Public Sub ClearAppDbService()
      _toAppDbService = Nothing
   End Sub

#Region "Log"

   Protected Sub AddInfo(text As String, Optional IncludeTime As Boolean = False)
      _notes.AppendLine(If(IncludeTime, $"{text} @{APSV.LocalDateTime}", text))
   End Sub

   Protected Sub AddWarning(text As String)
      _hasWarning = True
      _notes.AppendLine($"WARNING: {text}")
   End Sub

   Protected Sub AddError(text As String)
      _errors.Add(text)
      _notes.AppendLine($"ERROR: {text}")
   End Sub

#End Region

#Region "Results"

   ''' <summary>
   ''' Completed, CompletedWithWarnings or CompletedWithErrors from what was logged; the errors
   ''' become the JobErrorMessage.
   ''' </summary>
   Protected Function JobCompletionResult() As JobExecutionResult
      Dim result As New JobExecutionResult With {.Result = EventStatus.Completed}
      If _errors.Count > 0 Then
         result.Result = EventStatus.CompletedWithErrors
         result.JobErrorMessage = String.Join(vbCrLf, _errors)
      ElseIf _hasWarning Then
         result.Result = EventStatus.CompletedWithWarnings
      End If
      Return result
   End Function

   Protected Function JobCompletionResult(cacheItem As CacheItem) As JobExecutionResult
      Return Error_JobExecutionResult(cacheItem)
   End Function

   Protected Function JobCompletionResult(result As JobHelperResult) As JobExecutionResult
      Return Error_JobExecutionResult(result)
   End Function

   ''' <summary>
   ''' Logs the procedure's messages, then completes the job, or aborts it when the procedure failed.
   ''' </summary>
   Protected Function JobCompletionResult(procResult As ProcResult) As JobExecutionResult
      If procResult.HasInformation Then AddInfo(procResult.InformationString)
      If Not procResult.Success Then Return JobError(procResult.ExtendedErrorMessage)
      Return JobCompletionResult()
   End Function

   Protected Function Error_JobExecutionResult(cacheItem As CacheItem, Optional isSingleRowError As Boolean = False) As JobExecutionResult
      Return JobError(If(isSingleRowError, cacheItem.SingleRowDataErrorMessage, cacheItem.ExtendedErrorMessage))
   End Function

   Protected Function Error_JobExecutionResult(result As JobHelperResult) As JobExecutionResult
      Return JobError(result.CriticalErrorMessage)
   End Function

   Private Function JobError(errorMessage As String) As JobExecutionResult
      AddError(errorMessage)
      Return New JobExecutionResult With {.Result = EventStatus.AbortedWithCriticalError, .JobErrorMessage = errorMessage}
   End Function

#End Region

End Class
End Namespace
