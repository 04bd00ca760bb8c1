Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' Deletes the addresses that nothing refers to any more.
''' </summary>
Public Class Address_DeleteOrphans
   Inherits BaseJob

   Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
   End Sub

   Public Overrides Function Execute() As JobExecutionResult

      Dim result As ProcResult = _toAppDbService.Address_DeleteOrphans.Execute()
      Return JobCompletionResult(result)

   End Function

End Class
End Namespace
