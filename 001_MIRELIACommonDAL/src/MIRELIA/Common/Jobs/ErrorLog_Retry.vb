Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' Retries the error log entries that could not be processed.
''' </summary>
Public Class ErrorLog_Retry
   Inherits BaseJob

   Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
   End Sub

   Public Overrides Function Execute() As JobExecutionResult

      Dim result As ProcResult = _toAppDbService.ErrorLog_Retry.Execute()
      Return JobCompletionResult(result)

   End Function

End Class
End Namespace
