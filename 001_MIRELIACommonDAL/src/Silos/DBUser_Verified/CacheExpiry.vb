Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUser_Verified
''' <summary>
''' Clears the cached results of every listed data silo at once, since a process can change rows
''' behind any of them. A new cached silo needs its own region here, or its old results will outlive
''' a process.
''' </summary>
Public Class CacheExpiry

   ''' <summary>
   ''' Removes items from the cache where a Process has been used to change data.
   ''' </summary>
   Public Shared Sub ExpireProcessRelatedCache()

#Region "Table (Client)"

      ' Each line empties a CacheItemList reached through a data layer type rather than through an
      ' instance, so the clear affects every later read of that silo. The regions share no state
      ' and pass nothing between them, so their order has no effect unless a clear fails.
      APSV.DataLayer.Client.CacheItemList.Clear()

#End Region

#Region "Table (Client_List)"

      ' A table's list, search and simple-list silos are cleared along with its base silo, so a
      ' list view and a single-row read both go back to the database after the same process.
      APSV.DataLayer.Client_List.CacheItemList.Clear()

#End Region

#Region "Table (Client_Search)"

      APSV.DataLayer.Client_Search.CacheItemList.Clear()

#End Region

#Region "Table (Client_SimpleList)"

      APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()

#End Region

#Region "Table (ContactLog)"

      ' No clear is wrapped in error handling. If any Clear throws, the exception leaves the
      ' method, and every region below it keeps its cached results until the next call.
      APSV.DataLayer.ContactLog.CacheItemList.Clear()

#End Region

#Region "Table (ContactLog_ActionCount)"

      APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
      ' This is the only place a menu-count refresh is requested. Every region always runs, so
      ' each call sets this flag, not just calls that changed contact logs.
      APSV.IsRefreshMenuCount = True

#End Region

#Region "Table (ContactLog_ActionList)"

      ' The menu-count flag is set in the region above. A failure from here down therefore still
      ' leaves that flag set, while the caches after the failing line stay filled.
      APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()

#End Region

#Region "Table (Engineer)"

      APSV.DataLayer.Engineer.CacheItemList.Clear()

#End Region

#Region "Table (Issue)"

      APSV.DataLayer.Issue.CacheItemList.Clear()

#End Region

#Region "Table (Issue_List)"

      APSV.DataLayer.Issue_List.CacheItemList.Clear()

#End Region

#Region "Table (Issue_SimpleList)"

      APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()

#End Region

#Region "Table (IssueAction)"

      APSV.DataLayer.IssueAction.CacheItemList.Clear()

#End Region

#Region "Table (IssueAction_List)"

      APSV.DataLayer.IssueAction_List.CacheItemList.Clear()

#End Region

#Region "Table (Job)"

      APSV.DataLayer.Job.CacheItemList.Clear()

#End Region

#Region "Table (Job_FullDetails)"

      ' Detail silos such as this one are emptied on every call along with their base tables,
      ' whichever tables the process actually touched.
      APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()

#End Region

#Region "Table (Job_List)"

      APSV.DataLayer.Job_List.CacheItemList.Clear()

#End Region

#Region "Table (Job_SimpleList)"

      APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()

#End Region

#Region "Table (JobEngineer)"

      APSV.DataLayer.JobEngineer.CacheItemList.Clear()

#End Region

#Region "Table (JobEngineer_List)"

      APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()

#End Region

#Region "Table (JobIssueAction_Details)"

      APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()

#End Region

#Region "Table (Machine)"

      ' Once a call finishes without an exception, none of the silos listed here still holds a
      ' result that was cached before the call.
      APSV.DataLayer.Machine.CacheItemList.Clear()

#End Region

#Region "Table (Machine_List)"

      APSV.DataLayer.Machine_List.CacheItemList.Clear()

#End Region

#Region "Table (Machine_SimpleList)"

      APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()

#End Region

#Region "Table (MachineIssue)"

      APSV.DataLayer.MachineIssue.CacheItemList.Clear()

#End Region

#Region "Table (Part_List)"

      APSV.DataLayer.Part_List.CacheItemList.Clear()

#End Region

#Region "Table (SalesOrder)"

      APSV.DataLayer.SalesOrder.CacheItemList.Clear()

#End Region

#Region "Table (SalesOrder_List)"

      APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()

#End Region

#Region "Table (SalesOrderLine)"

      ' Each sales order line silo has its own list, so each one needs its own clear. Emptying the
      ' base SalesOrderLine list does nothing to the grid, ancillary, machine or spare part lists.
      APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()

#End Region

#Region "Table (SalesOrderLine_AncillaryList)"

      APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()

#End Region

#Region "Table (SalesOrderLine_GridList)"

      APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()

#End Region

#Region "Table (SalesOrderLine_List)"

      APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()

#End Region

#Region "Table (SalesOrderLine_Machine)"

      APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()

#End Region

#Region "Table (SalesOrderLine_SparePartList)"

      APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()

#End Region

#Region "Table (SaleType_BySalesOrder)"

      APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()

#End Region

#Region "Table (Timesheet)"

      APSV.DataLayer.Timesheet.CacheItemList.Clear()

#End Region

#Region "Table (TimesheetList)"

      APSV.DataLayer.TimesheetList.CacheItemList.Clear()

#End Region

#Region "Table (TimesheetSummary)"

      APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

#End Region

#Region "Table (DBUser)"

      ' User, permission and session caches are cleared too, so role and permission checks read
      ' the database again after any process.
      APSV.DataLayer.DBUser.CacheItemList.Clear()

#End Region

#Region "Table (DBUser_IsAllPasswordResetEmailPending)"

      ' The pending-email silos are cleared as well, so the next check after a process queries the
      ' database again instead of returning an answer cached before the process ran.
      APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()

#End Region

#Region "Table (DBUser_IsTwoFactorEmailPending)"

      APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear()

#End Region

#Region "Table (DBUser_IsVerifyEmailPending)"

      APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()

#End Region

#Region "Table (DBUser_List)"

      APSV.DataLayer.DBUser_List.CacheItemList.Clear()

#End Region

#Region "Table (DBUser_SimpleList)"

      APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()

#End Region

#Region "Table (DBUser_SQLServerList)"

      APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()

#End Region

#Region "Table (DBUserPermission)"

      APSV.DataLayer.DBUserPermission.CacheItemList.Clear()

#End Region

#Region "Table (DBUserRoleSecurity)"

      APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()

#End Region

#Region "Table (DBUserRoleSecurity_List)"

      APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()

#End Region

#Region "Table (Permissions)"

      APSV.DataLayer.Permissions.CacheItemList.Clear()

#End Region

#Region "Table (Permissions_Web)"

      APSV.DataLayer.Permissions_Web.CacheItemList.Clear()

#End Region

#Region "Table (SQLUser_Invalid)"

      ' These silos are emptied on every call like the rest. A stale entry can only come back if
      ' something reads and caches it again after this method returns.
      APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()

#End Region

#Region "Table (SQLUser_Missing)"

      APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()

#End Region

#Region "Table (UnauthorisedSession)"

      APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()

#End Region

#Region "Table (Config)"

      ' Configuration caches are included, so settings reload on the next read after a process.
      APSV.DataLayer.Config.CacheItemList.Clear()

#End Region

#Region "Table (Config_SMSAlertRecipientList)"

      APSV.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()

#End Region

#Region "Table (Config_UpdateScript)"

      APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear()

#End Region

#Region "Table (DBSchedule)"

      ' The schedule silos are emptied here too, so schedule reads made after a process come from
      ' the database.
      APSV.DataLayer.DBSchedule.CacheItemList.Clear()

#End Region

#Region "Table (DBScheduleJob)"

      APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()

#End Region

#Region "Table (DBScheduler_List)"

      APSV.DataLayer.DBScheduler_List.CacheItemList.Clear()

#End Region

#Region "Table (ErrorLog_SQLTimeoutAlertText)"

      APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()

#End Region

#Region "Table (WebsiteAction)"

      ' This is the last clear. The method returns nothing and reports no count, so a caller
      ' cannot tell which lists held entries before the call or whether any were already empty.
      APSV.DataLayer.WebsiteAction.CacheItemList.Clear()

#End Region

   End Sub

End Class
End Namespace
