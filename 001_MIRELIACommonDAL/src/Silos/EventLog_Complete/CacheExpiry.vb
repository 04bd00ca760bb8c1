Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.EventLog_Complete
''' <summary>
''' Clears the event log and scheduled job caches once a job completes.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        APSV.DataLayer.EventLog.CacheItemList.Clear()
        APSV.DataLayer.EventLog_DeploymentList.CacheItemList.Clear()
        APSV.DataLayer.EventLog_List.CacheItemList.Clear()
        APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
    End Sub

End Class
End Namespace
