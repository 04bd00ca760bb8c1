Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' Backs up the database to a compressed .bak in the row's BACKUPFILEFOLDER.
''' </summary>
Public Class BakBackup
   Inherits BaseJob

   Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
   End Sub

   Public Overrides Function Execute() As JobExecutionResult

      ' The source and target credentials are the same database, because BaseJob sets both from
      ' the data layer.
      Dim helper = New JobHelper(_jobExecution.DBScheduleJobDataRow, _fromDatabase, _toDatabase, _toAppDbService)

      ' Passing AddInfo writes the helper's progress into the job's notes.
      Dim result As JobHelperResult = helper.BAKBackup(AddressOf AddInfo)
      If result.IsCriticalError Then Return JobCompletionResult(result)

      ' The job's status comes from whatever warnings or errors were logged.
      Return JobCompletionResult

   End Function

End Class
End Namespace
