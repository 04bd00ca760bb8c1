Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.EventLog_Overnight
''' <summary>
''' Clears the caches that hold rows the procedure changes.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        APSV.DataLayer.EventLog.CacheItemList.Clear()
        APSV.DataLayer.EventLog_DeploymentList.CacheItemList.Clear()
        APSV.DataLayer.EventLog_List.CacheItemList.Clear()
    End Sub

End Class
End Namespace
