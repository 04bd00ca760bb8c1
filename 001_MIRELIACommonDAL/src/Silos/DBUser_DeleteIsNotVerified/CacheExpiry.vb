' Empties a fixed set of shared data-layer caches in one shared call that needs no instance. Each
' entry is a `CacheItemList` on `APSV.DataLayer`, grouped by area: clients, contact logs,
' engineers, issues, jobs, machines, parts, sales orders, timesheets, users, permissions,
' scheduled jobs and website actions. One shared flag is also set, so menu counts are marked for
' refresh. Nothing is read or returned, so the order of the clears carries no meaning apart from
' where the flag sits.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUser_DeleteIsNotVerified

    Public Class CacheExpiry
        ''' <summary>
        ''' Clears every list named here on each call, whichever records actually changed. A cache
        ''' that should also be dropped after this process has to be added to this list by hand.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.Client.CacheItemList.Clear()
            APSV.DataLayer.Client_List.CacheItemList.Clear()
            APSV.DataLayer.Client_Search.CacheItemList.Clear()
            APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ContactLog.CacheItemList.Clear()
            APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Sets the shared refresh flag right after the action count cache is cleared. It is a
            ' plain assignment, so it stays True until other code resets it.
            APSV.IsRefreshMenuCount = True
            APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            APSV.DataLayer.Engineer.CacheItemList.Clear()
            APSV.DataLayer.Issue.CacheItemList.Clear()
            APSV.DataLayer.Issue_List.CacheItemList.Clear()
            APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.IssueAction.CacheItemList.Clear()
            APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
            APSV.DataLayer.Job.CacheItemList.Clear()
            APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
            APSV.DataLayer.Job_List.CacheItemList.Clear()
            APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.JobEngineer.CacheItemList.Clear()
            APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()
            APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
            APSV.DataLayer.Machine.CacheItemList.Clear()
            APSV.DataLayer.Machine_List.CacheItemList.Clear()
            APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()
            APSV.DataLayer.Part_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
            APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
            APSV.DataLayer.Timesheet.CacheItemList.Clear()
            APSV.DataLayer.TimesheetList.CacheItemList.Clear()
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
            ' From here on the user, security, permission and session caches are cleared too, so
            ' cached rights and pending email states are not reused after the process runs.
            APSV.DataLayer.DBUser.CacheItemList.Clear()
            APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_List.CacheItemList.Clear()
            APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            APSV.DataLayer.DBUserPermission.CacheItemList.Clear()
            APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
            APSV.DataLayer.Permissions.CacheItemList.Clear()
            APSV.DataLayer.Permissions_Web.CacheItemList.Clear()
            APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()
            APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()
            ' The scheduled job and website action caches are the last ones cleared.
            APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
            APSV.DataLayer.WebsiteAction.CacheItemList.Clear()
        End Sub
    End Class

End Namespace
