Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' Refreshes the SQL logins, users, roles and permissions of the database.
''' </summary>
Public Class SecurityRefresh
   Inherits BaseJob

   Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
   End Sub

   Public Overrides Function Execute() As JobExecutionResult

      ' The three logging delegates write the helper's messages into the job's notes; warnings and
      ' errors also set the status that JobCompletionResult reports later.
      Dim result As JobHelperResult = SecurityHelper.ProcessAllSecurity(_toAppDbService, AddressOf AddInfo, AddressOf AddWarning, AddressOf AddError)
      ' Only a critical error aborts the job; errors logged through AddError still let it
      ' complete.
      If result.IsCriticalError Then Return JobCompletionResult(result)

      Return JobCompletionResult

   End Function

End Class
End Namespace
