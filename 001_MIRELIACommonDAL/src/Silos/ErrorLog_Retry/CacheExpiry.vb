Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.ErrorLog_Retry
''' <summary>
''' Clears the caches that hold rows the procedure changes.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        APSV.DataLayer.ErrorLog.CacheItemList.Clear()
    End Sub

End Class
End Namespace
