Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Config
''' <summary>
''' Clears the caches that hold config data once the config is saved.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
        APSV.DataLayer.Config.CacheItemList.Clear()
        APSV.DataLayer.Config_Deployment.CacheItemList.Clear()
        APSV.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
        APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear()
        APSV.DataLayer.Config_WebStatus.CacheItemList.Clear()
    End Sub

End Class
End Namespace
