' Clears the cached results of many data-layer silos after a password save, so later reads go back
' to the database instead of reusing earlier entries. Each line empties one silo's CacheItemList
' through Extensions.Clear, and clearing is unconditional, so an already empty list is handled
' like any other. Alongside the action-count cache it raises the menu-count refresh flag.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUserPassword
Public Class CacheExpiry
  ''' <summary>
  ''' Called from the Finally block of DBUserPassword.API.Save, so it runs after every save attempt,
  ''' successful or not.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    Extensions.Clear(APSV.DataLayer.Client.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Client_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Client_Search.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Client_SimpleList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.ContactLog.CacheItemList)
    Extensions.Clear(APSV.DataLayer.ContactLog_ActionCount.CacheItemList)
    ' Set beside clearing the action-count cache so that menu counts are refreshed as well as the
    ' cached counts.
    APSV.IsRefreshMenuCount = True
    Extensions.Clear(APSV.DataLayer.ContactLog_ActionList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Engineer.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Issue.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Issue_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Issue_SimpleList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.IssueAction.CacheItemList)
    Extensions.Clear(APSV.DataLayer.IssueAction_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Job.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Job_FullDetails.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Job_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Job_SimpleList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.JobEngineer.CacheItemList)
    Extensions.Clear(APSV.DataLayer.JobEngineer_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.JobIssueAction_Details.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Machine.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Machine_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Machine_SimpleList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.MachineIssue.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Part_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SalesOrder.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SalesOrder_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SalesOrderLine.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SalesOrderLine_GridList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SalesOrderLine_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SalesOrderLine_Machine.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SaleType_BySalesOrder.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Timesheet.CacheItemList)
    Extensions.Clear(APSV.DataLayer.TimesheetList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.TimesheetSummary.CacheItemList)
    ' Every silo cleared by the DBUserPassword_IsCurrent process expiry is also cleared in this
    ' list, so a save expires at least as much as that process does.
    Extensions.Clear(APSV.DataLayer.DBUser.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_SimpleList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUser_SQLServerList.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUserPermission.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUserRoleSecurity.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Permissions.CacheItemList)
    Extensions.Clear(APSV.DataLayer.Permissions_Web.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SQLUser_Invalid.CacheItemList)
    Extensions.Clear(APSV.DataLayer.SQLUser_Missing.CacheItemList)
    Extensions.Clear(APSV.DataLayer.UnauthorisedSession.CacheItemList)
    Extensions.Clear(APSV.DataLayer.DBScheduleJob.CacheItemList)
    Extensions.Clear(APSV.DataLayer.WebsiteAction.CacheItemList)
  End Sub
End Class
End Namespace
