Imports System.IO
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Silos.DBScheduleJob
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' Backs up the database to a compressed .bak in the row's BACKUPFILEFOLDER, then uploads it to the
''' BACKUPCONTAINERNAME container with the creationdatetime metadata that ManageBlobBackups reads.
''' </summary>
Public Class BackupToBlob
   Inherits BaseJob

   Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
   End Sub

   Public Overrides Function Execute() As JobExecutionResult

      Dim backupFileFolder = _jobExecution.DBScheduleJobDataRow.Field(Of String)(Fields.BACKUPFILEFOLDER)
      Dim containerName = _jobExecution.DBScheduleJobDataRow.Field(Of String)(Fields.BACKUPCONTAINERNAME)

      Dim helper = New JobHelper(_jobExecution.DBScheduleJobDataRow, _fromDatabase, _toDatabase, _toAppDbService)
      Dim result As JobHelperResult = helper.BAKBackup(AddressOf AddInfo)
      If result.IsCriticalError Then Return JobCompletionResult(result)

      'The compressed backup just written is the newest one in the folder
      Dim backupFile = (From fi In New DirectoryInfo(backupFileFolder).GetFiles("*.bak.gz")
                        Order By fi.LastWriteTime Descending).FirstOrDefault
      If backupFile Is Nothing Then Return JobCompletionResult(New JobHelperResult($"No compressed backup file was found in '{backupFileFolder}'"))

      AddInfo($"Uploading {backupFile.Name} to Blob Storage container {containerName} ...", True)
      Dim fs As New BlobStorageHelper(Enums.RemoteServer.BackupBlobStorage, containerName)
      Dim metadataItems As New List(Of BlobStorageHelper.MetadataItem) From {New BlobStorageHelper.MetadataItem("creationdatetime", Date.Now.ToString("s"))}
      result = fs.UploadFile(backupFile.Name, backupFile.FullName, Nothing, metadataItems, False, AddressOf AddInfo)
      If result.IsCriticalError Then Return JobCompletionResult(result)

      Return JobCompletionResult

   End Function

End Class
End Namespace
