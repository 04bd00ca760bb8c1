' Empties the CacheItemList of each data-layer silo listed below, all reached through
' Common.Helpers.APSV.DataLayer, so that later reads of those silos find no cached results and
' query the database again. The silos cover clients, contact logs, engineers, issues, jobs,
' machines, parts, sales orders, timesheets, users, permissions, sessions, configuration,
' schedules, error logs and website actions. It also sets APSV.IsRefreshMenuCount. The method
' keeps no state of its own, and the clears do not depend on one another.
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUser_PasswordResetRequest
	Public Class CacheExpiry
		''' <summary>
		''' Shared, so callers run it without an instance. For a silo built like
		''' DBUser_SimpleList.API, an emptied list means the next Get finds no match, leaves
		''' MasterData as Nothing and runs its stored procedure again.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Client_Search.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.ContactLog.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
			' The flag is raised next to the ContactLog_ActionCount clear, which tells whatever
			' reads it that counts taken from that silo should be fetched again.
			Common.Helpers.APSV.IsRefreshMenuCount = True
			Common.Helpers.APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Engineer.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Issue.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Issue_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.IssueAction.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.JobEngineer.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Machine.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Machine_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.MachineIssue.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Part_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Timesheet.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.TimesheetList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
			' The user, permission and role silos are cleared as well, so cached user lists and
			' permission data do not outlive this process.
			Common.Helpers.APSV.DataLayer.DBUser.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBUser_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBUserPermission.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Permissions.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Permissions_Web.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()
			' Configuration, scheduler, error-log and website-action caches are emptied last, and
			' nothing in this method relies on that order.
			Common.Helpers.APSV.DataLayer.Config.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBSchedule.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.DBScheduler_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.ErrorLog.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.WebsiteAction.CacheItemList.Clear()
		End Sub
	End Class
End Namespace
