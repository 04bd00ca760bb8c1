Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' Deletes the users whose email address was never verified.
''' </summary>
Public Class DBUser_DeleteIsNotVerified
   Inherits BaseJob

   Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
   End Sub

   Public Overrides Function Execute() As JobExecutionResult

      Dim result As ProcResult = _toAppDbService.DBUser_DeleteIsNotVerified.Execute()
      Return JobCompletionResult(result)

   End Function

End Class
End Namespace
