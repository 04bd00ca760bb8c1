Imports MIRELIA.Common.DAL.Constants

Namespace Global.MIRELIA.Common.Jobs
''' <summary>
''' The outcome of one job run: its event status and, when it did not complete cleanly, the error.
''' </summary>
Public Class JobExecutionResult
   Public Property Result As EventStatus = EventStatus.InProgress
   Public Property JobErrorMessage As String
End Class
End Namespace
