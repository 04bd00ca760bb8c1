' Empties the cached result lists of the data-layer silos tied to overnight processing and sets a
' shared APSV flag for menu counts. Execute in the Overnight API calls it from its Finally block,
' so it runs after every attempt, whether or not the procedure succeeded. Once the lists are
' empty, later reads cannot be answered from entries cached before the run.
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Overnight
Public Class CacheExpiry

    ''' <summary>
    ''' Shared, so it needs no instance; it touches only the global APSV data layer, and any silo
    ''' not listed here keeps its cache across overnight runs.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        MIRELIA.Common.Helpers.APSV.DataLayer.ContactLog.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
        ' Not a cache clear: it sets a shared APSV flag and leaves other code to act on it.
        MIRELIA.Common.Helpers.APSV.IsRefreshMenuCount = True
        MIRELIA.Common.Helpers.APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.DBUser.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.DBUser_List.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.Permissions.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.Config.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.DBSchedule.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.DBScheduler_List.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
        MIRELIA.Common.Helpers.APSV.DataLayer.WebsiteAction.CacheItemList.Clear()

    End Sub

End Class
End Namespace
