' Clears the caches touched by the password process: the action count together with the menu-count
' refresh flag, the user and permission silos, the SQL user checks and unauthorised sessions, each
' emptied through Extensions.Clear. Every silo here is also cleared by the save-related expiry in
' the DBUserPassword namespace.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUserPassword_IsCurrent
Public Class CacheExpiry
  Public Shared Sub ExpireProcessRelatedCache()
    Extensions.Clear(APSV.DataLayer.ContactLog_ActionCount.CacheItemList)
    APSV.IsRefreshMenuCount = True
    Extensions.Clear(APSV.DataLayer.DBUser.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_SimpleList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_SQLServerList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Permissions.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SQLUser_Invalid.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SQLUser_Missing.CacheItemList)
    Extensions.Clear(APSV.DataLayer.UnauthorisedSession.CacheItemList)
  End Sub
End Class
End Namespace
