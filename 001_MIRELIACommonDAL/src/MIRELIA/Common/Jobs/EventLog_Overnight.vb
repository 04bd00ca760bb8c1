Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' Runs the overnight processing of the event log.
''' </summary>
Public Class EventLog_Overnight
   Inherits BaseJob

   Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
   End Sub

   Public Overrides Function Execute() As JobExecutionResult

      Dim result As ProcResult = _toAppDbService.EventLog_Overnight.Execute()
      Return JobCompletionResult(result)

   End Function

End Class
End Namespace
