Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.EventLog
''' <summary>
''' Clears the event log caches once a record changes.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
        APSV.DataLayer.EventLog.CacheItemList.Clear()
        APSV.DataLayer.EventLog_DeploymentList.CacheItemList.Clear()
        APSV.DataLayer.EventLog_List.CacheItemList.Clear()
    End Sub

End Class
End Namespace
