' Removes expired backup blobs from one container of the backup blob storage server, using the
' container name and retention days from the job row. It lists the container, reads each blob's
' creationdatetime metadata, and deletes a blob when that value does not parse as a date or is
' older than the retention period. Progress is reported through AddInfo and AddError. The first
' critical error from listing, reading metadata or deleting ends the run at once with that result.
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Jobs.Models
Imports MIRELIA.Common.DAL.Silos.DBScheduleJob
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Jobs
Public Class ManageBlobBackups
   Inherits BaseJob

   Public Sub New(jobExecution As JobExecution)
      MyBase.New(jobExecution)
   End Sub

   Public Overrides Function Execute() As JobExecutionResult

      Dim containerName = _jobExecution.DBScheduleJobDataRow.Field(Of String)(Fields.BACKUPCONTAINERNAME)
      Dim retentionDays = _jobExecution.DBScheduleJobDataRow.Field(Of Integer)(Fields.BACKUPRETENTIONDAYS)
      Dim deletedAtLeastOneBlob As Boolean = False

      Dim fs As New BlobStorageHelper(Enums.RemoteServer.BackupBlobStorage, containerName)

      AddInfo("Getting list of blobs ...")

      Dim result As JobHelperResult
      Dim fileNameList As List(Of String)
      Dim blobListResult = fs.GetBlobList(AddressOf AddInfo)
      result = blobListResult.Item1
      fileNameList = blobListResult.Item2
      ' A listing failure returns before any blob is touched.
      If result.IsCriticalError Then Return JobCompletionResult(result)

      For Each fileName In fileNameList

          Dim dateString As String
          Dim metaDataResult = fs.GetMetaData(fileName, "creationdatetime", AddressOf AddInfo)
          result = metaDataResult.Item1
          dateString = metaDataResult.Item2
          ' A critical error here stops the loop; blobs already deleted in earlier iterations stay
          ' deleted.
          If result.IsCriticalError Then Return JobCompletionResult(result)

          Dim creationDate As Date
          Dim noDateMetaData As Boolean = Not Date.TryParse(dateString, creationDate)
          ' With retentionDays = 30 the cutoff is now minus 30 days; a blob created 31 days ago
          ' lies before the cutoff, so Compare is positive and it is deleted, while one created
          ' exactly at the cutoff gives zero and is kept.
          Dim tooOld As Boolean = Date.Compare(Date.Now.AddDays(0 - retentionDays), creationDate) > 0

          If noDateMetaData OrElse tooOld Then

              result = fs.DeleteFile(fileName, AddressOf AddInfo)
              If result.IsCriticalError Then Return JobCompletionResult(result)

              ' noDateMetaData is tested first, so a blob that is both is logged as an error and
              ' does not count as a deletion.
              If noDateMetaData Then
                  AddError($"Deleted blob with missing metadata: {fileName}")
              ElseIf tooOld Then
                  AddInfo($"Deleted Blob: {fileName}")
                  deletedAtLeastOneBlob = True
              End If

          End If

      Next

      ' Only age-based deletions set the flag, so a run that removed only blobs without date
      ' metadata still logs this message.
      If deletedAtLeastOneBlob = False Then
         AddInfo("No expired files found in the blob storage container", True)
      End If

      Return JobCompletionResult

   End Function

End Class
End Namespace
