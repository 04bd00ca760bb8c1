Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Jobs.Models
Imports MIRELIA.Common.DAL.Silos.DBScheduleJob
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' Cleans up backups using the row's BACKUPFILEFOLDER and BACKUPRETENTIONDAYS.
''' </summary>
Public Class ManageBackups
   Inherits BaseJob

   Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
   End Sub

   Public Overrides Function Execute() As JobExecutionResult

      'We will need the Config record
      'This call is accessing APPDB
      Dim cacheItem As CacheItem = _toAppDbService.Config.Get()
      ' A failed Config read ends the job before any cleanup starts.
      If cacheItem.Success = False Then Return JobCompletionResult(cacheItem)

      Dim result As JobHelperResult

      'Call the helper
      'Create the actions for the helpers to call back on
      result = JobHelper.ManageBackups(AddressOf AddInfo,
                                       _jobExecution.DBScheduleJobDataRow.Field(Of String)(Fields.BACKUPFILEFOLDER),
                                       _jobExecution.DBScheduleJobDataRow.Field(Of Integer)(Fields.BACKUPRETENTIONDAYS))
      ' Only critical errors stop here; any other outcome goes to normal completion.
      If result.IsCriticalError Then Return JobCompletionResult(result)

      'Finished, return the result
      Return JobCompletionResult

   End Function

End Class
End Namespace
