' Clears a fixed set of cached data-layer result lists in one call and marks the menu count for
' refresh. Client, contact log, issue, job, machine, sales order, timesheet, user, permission,
' config and scheduler caches are all dropped together. The unauthorised-user process API calls it
' from its Finally block, so the clearing happens whether the stored procedure succeeded or
' failed.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers.APSV

Namespace Silos.DBUser_TwoFactorRequest

''' <summary>
''' Holds no state of its own; its single shared method works only through the shared APSV data
''' layer.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Takes no arguments and returns nothing. Each line discards the cached items of one
    ''' data-layer entry, and no line depends on another. A new cache that the process can affect
    ''' needs one more Clear line here.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        ' Client and contact log caches come first; the order only groups related entries and has
        ' no other effect.
        APSV.DataLayer.Client.CacheItemList.Clear
        APSV.DataLayer.Client_List.CacheItemList.Clear
        APSV.DataLayer.Client_Search.CacheItemList.Clear
        APSV.DataLayer.Client_SimpleList.CacheItemList.Clear
        APSV.DataLayer.ContactLog.CacheItemList.Clear
        APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear
        'ensure that the contact log menu count is updated...
        Common.Helpers.APSV.IsRefreshMenuCount = True
        APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear
        APSV.DataLayer.Engineer.CacheItemList.Clear
        APSV.DataLayer.Issue.CacheItemList.Clear
        APSV.DataLayer.Issue_List.CacheItemList.Clear
        APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear
        APSV.DataLayer.IssueAction.CacheItemList.Clear
        APSV.DataLayer.IssueAction_List.CacheItemList.Clear
        ' List, simple list and detail variants of the same data are separate caches, so each one
        ' is cleared on its own line.
        APSV.DataLayer.Job.CacheItemList.Clear
        APSV.DataLayer.Job_FullDetails.CacheItemList.Clear
        APSV.DataLayer.Job_List.CacheItemList.Clear
        APSV.DataLayer.Job_SimpleList.CacheItemList.Clear
        APSV.DataLayer.JobEngineer.CacheItemList.Clear
        APSV.DataLayer.JobEngineer_List.CacheItemList.Clear
        APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear
        APSV.DataLayer.Machine.CacheItemList.Clear
        APSV.DataLayer.Machine_List.CacheItemList.Clear
        APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear
        APSV.DataLayer.MachineIssue.CacheItemList.Clear
        APSV.DataLayer.Part_List.CacheItemList.Clear
        APSV.DataLayer.SalesOrder.CacheItemList.Clear
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear
        APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear
        APSV.DataLayer.Timesheet.CacheItemList.Clear
        APSV.DataLayer.TimesheetList.CacheItemList.Clear
        APSV.DataLayer.TimesheetSummary.CacheItemList.Clear
        ' User, permission and session caches include the pending two-factor, verification and
        ' password reset email flags, so user changes made by the process are not hidden by stale
        ' entries.
        APSV.DataLayer.DBUser.CacheItemList.Clear
        APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
        APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear
        APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
        APSV.DataLayer.DBUser_List.CacheItemList.Clear
        APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear
        APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear
        APSV.DataLayer.DBUserPermission.CacheItemList.Clear
        APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear
        APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
        APSV.DataLayer.Permissions.CacheItemList.Clear
        APSV.DataLayer.Permissions_Web.CacheItemList.Clear
        APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear
        APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear
        APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear
        ' Config, schedule, error log and website action caches close the list.
        APSV.DataLayer.Config.CacheItemList.Clear
        APSV.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear
        APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear
        APSV.DataLayer.DBSchedule.CacheItemList.Clear
        APSV.DataLayer.DBScheduleJob.CacheItemList.Clear
        APSV.DataLayer.DBScheduler_List.CacheItemList.Clear
        APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
        APSV.DataLayer.WebsiteAction.CacheItemList.Clear
    End Sub

End Class

End Namespace
