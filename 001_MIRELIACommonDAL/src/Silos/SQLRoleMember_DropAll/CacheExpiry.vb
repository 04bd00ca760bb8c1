Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.SQLRoleMember_DropAll
''' <summary>
''' Clears the permission caches, which the change of database roles makes stale.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        APSV.DataLayer.DBUserPermission.CacheItemList.Clear()
        APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
        APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
        APSV.DataLayer.Permissions.CacheItemList.Clear()
        APSV.DataLayer.Permissions_Web.CacheItemList.Clear()
    End Sub

End Class
End Namespace
