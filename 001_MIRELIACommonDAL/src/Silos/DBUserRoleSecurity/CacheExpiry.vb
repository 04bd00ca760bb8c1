' Empties the cached query results of many data-layer silos in one pass: clients, contact logs,
' issues, jobs, machines, sales orders, timesheets, users, permissions, config and schedules. A
' Get such as DBUserRoleSecurity_IsFullAccess.API.Get queries the database only when no cached
' item matches, so each list cleared here is reloaded on its next request. The lists are cleared
' one after another rather than together, and the only other effect is raising
' APSV.IsRefreshMenuCount.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUserRoleSecurity

  Public Class CacheExpiry

    ''' <summary>
    ''' Takes no arguments and returns nothing. Each line empties one silo's CacheItemList, so
    ''' entries that have not yet expired are dropped as well. Adding a new silo whose data depends
    ''' on saved records means adding its Clear call here.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      APSV.DataLayer.Client.CacheItemList.Clear()
      APSV.DataLayer.Client_List.CacheItemList.Clear()
      APSV.DataLayer.Client_Search.CacheItemList.Clear()
      APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.ContactLog.CacheItemList.Clear()
      APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
      ' Raised right after the action-count cache is emptied, so code that reacts to this flag
      ' sees that count cache already cleared.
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
      ' From here on, the user, role-security and permission caches are cleared, including the
      ' IsFullAccess lookup.
      APSV.DataLayer.DBUser.CacheItemList.Clear()
      APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
      APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear()
      APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
      APSV.DataLayer.DBUser_List.CacheItemList.Clear()
      APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
      APSV.DataLayer.DBUserPermission.CacheItemList.Clear()
      APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
      APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear()
      APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
      APSV.DataLayer.Permissions.CacheItemList.Clear()
      APSV.DataLayer.Permissions_Web.CacheItemList.Clear()
      APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
      APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()
      APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()
      ' Configuration, scheduler, error-alert and website-action caches are cleared last.
      APSV.DataLayer.Config.CacheItemList.Clear()
      APSV.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
      APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear()
      APSV.DataLayer.DBSchedule.CacheItemList.Clear()
      APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
      APSV.DataLayer.DBScheduler_List.CacheItemList.Clear()
      APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
      APSV.DataLayer.WebsiteAction.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
