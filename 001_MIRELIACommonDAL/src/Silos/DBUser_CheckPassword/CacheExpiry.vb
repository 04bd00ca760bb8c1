' Empties the caches of a long fixed set of APSV.DataLayer members (clients, contact logs,
' engineers, issues, jobs, machines, parts, sales orders, timesheets, database users and
' permissions, schedule jobs, error logs and website actions), so nothing cached before the call
' survives it. One shared method does all the work and keeps no state of its own. It acts only on
' each member's CacheItemList and on one APSV flag.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUser_CheckPassword
Public Class CacheExpiry

  ''' <summary>
  ''' Each Clear is independent and runs in the order written. A data-layer cache left off this list
  ''' keeps its items after the call, so any new cache holding user, job or sales data has to be
  ''' added here to be expired too.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    APSV.DataLayer.Client.CacheItemList.Clear()
    APSV.DataLayer.Client_List.CacheItemList.Clear()
    APSV.DataLayer.Client_Search.CacheItemList.Clear()
    APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.ContactLog.CacheItemList.Clear()
    APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
    ' The menu-count refresh flag is raised once per call, between the contact-log cache clears.
    ' This method only ever sets it to True and never resets it.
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
    ' The caches from here down cover database users, their pending-email states, permissions,
    ' role security, SQL user checks and unauthorised sessions, followed by schedule jobs, error
    ' logs and website actions.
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
    APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
    APSV.DataLayer.ErrorLog.CacheItemList.Clear()
    APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
    APSV.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
    APSV.DataLayer.WebsiteAction.CacheItemList.Clear()

  End Sub

End Class
End Namespace
