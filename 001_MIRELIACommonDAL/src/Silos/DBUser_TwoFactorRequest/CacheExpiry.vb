Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers.APSV

Namespace Silos.DBUser_TwoFactorRequest

''' <summary>
''' Shared cache invalidation used after a process procedure runs.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Empties every listed cache whether or not the procedure succeeded, and nothing is kept per
    ''' user ID. A cache left off this list keeps serving rows read before the change.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        DataLayer.Client.CacheItemList.Clear
        DataLayer.Client_List.CacheItemList.Clear
        DataLayer.Client_Search.CacheItemList.Clear
        DataLayer.Client_SimpleList.CacheItemList.Clear
        DataLayer.ContactLog.CacheItemList.Clear
        DataLayer.ContactLog_ActionCount.CacheItemList.Clear
        'ensure that the contact log menu count is updated...
        Common.Helpers.APSV.IsRefreshMenuCount = True
        DataLayer.ContactLog_ActionList.CacheItemList.Clear
        DataLayer.Engineer.CacheItemList.Clear
        DataLayer.Issue.CacheItemList.Clear
        DataLayer.Issue_List.CacheItemList.Clear
        DataLayer.Issue_SimpleList.CacheItemList.Clear
        DataLayer.IssueAction.CacheItemList.Clear
        DataLayer.IssueAction_List.CacheItemList.Clear
        DataLayer.Job.CacheItemList.Clear
        DataLayer.Job_FullDetails.CacheItemList.Clear
        DataLayer.Job_List.CacheItemList.Clear
        DataLayer.Job_SimpleList.CacheItemList.Clear
        DataLayer.JobEngineer.CacheItemList.Clear
        DataLayer.JobEngineer_List.CacheItemList.Clear
        DataLayer.JobIssueAction_Details.CacheItemList.Clear
        DataLayer.Machine.CacheItemList.Clear
        DataLayer.Machine_List.CacheItemList.Clear
        DataLayer.Machine_SimpleList.CacheItemList.Clear
        DataLayer.MachineIssue.CacheItemList.Clear
        DataLayer.Part_List.CacheItemList.Clear
        DataLayer.SalesOrder.CacheItemList.Clear
        DataLayer.SalesOrder_List.CacheItemList.Clear
        DataLayer.SalesOrderLine.CacheItemList.Clear
        DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear
        DataLayer.SalesOrderLine_GridList.CacheItemList.Clear
        DataLayer.SalesOrderLine_List.CacheItemList.Clear
        DataLayer.SalesOrderLine_Machine.CacheItemList.Clear
        DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear
        DataLayer.SaleType_BySalesOrder.CacheItemList.Clear
        DataLayer.Timesheet.CacheItemList.Clear
        DataLayer.TimesheetList.CacheItemList.Clear
        DataLayer.TimesheetSummary.CacheItemList.Clear
        ' User, permission and SQL login caches, so their next read after the change comes from
        ' the database.
        DataLayer.DBUser.CacheItemList.Clear
        DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
        DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear
        DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
        DataLayer.DBUser_List.CacheItemList.Clear
        DataLayer.DBUser_SimpleList.CacheItemList.Clear
        DataLayer.DBUser_SQLServerList.CacheItemList.Clear
        DataLayer.DBUserPermission.CacheItemList.Clear
        DataLayer.DBUserRoleSecurity.CacheItemList.Clear
        DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
        DataLayer.Permissions.CacheItemList.Clear
        DataLayer.Permissions_Web.CacheItemList.Clear
        DataLayer.SQLUser_Invalid.CacheItemList.Clear
        DataLayer.SQLUser_Missing.CacheItemList.Clear
        DataLayer.UnauthorisedSession.CacheItemList.Clear
        ' Config and scheduler caches are dropped too, so every list here is reloaded on first use
        ' after any call.
        DataLayer.Config.CacheItemList.Clear
        DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear
        DataLayer.Config_UpdateScript.CacheItemList.Clear
        DataLayer.DBSchedule.CacheItemList.Clear
        DataLayer.DBScheduleJob.CacheItemList.Clear
        DataLayer.DBScheduler_List.CacheItemList.Clear
        DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear
        DataLayer.WebsiteAction.CacheItemList.Clear
    End Sub

End Class

End Namespace
