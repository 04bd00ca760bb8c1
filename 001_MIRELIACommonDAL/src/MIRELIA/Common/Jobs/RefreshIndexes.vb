Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' Refreshes the database's indexes.
''' </summary>
Public Class RefreshIndexes
   Inherits BaseJob

   Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
   End Sub

   Public Overrides Function Execute() As JobExecutionResult

      ' Runs the procedure through the data layer; JobCompletionResult logs its information and
      ' aborts the job if the procedure failed.
      Dim result As ProcResult = _toAppDbService.RefreshIndexes.Execute()
      Return JobCompletionResult(result)

   End Function

End Class
End Namespace
