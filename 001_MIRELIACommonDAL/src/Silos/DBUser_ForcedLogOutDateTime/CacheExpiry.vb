' Empties the cache lists of many data silos at once, so lookups against them start again from an
' empty cache. The routine is Shared and keeps no state of its own. It touches only the global
' APSV.DataLayer instances and one refresh flag, so it can be called whenever related data has
' changed.
Option Strict      On
Option Explicit On

Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUser_ForcedLogOutDateTime

    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()

            ' Each Clear discards all of that silo's entries, expired or not, instead of waiting
            ' for the expiry pruning done inside Get.
            APSV.DataLayer.Client.CacheItemList.Clear()
            APSV.DataLayer.Client_List.CacheItemList.Clear()
            APSV.DataLayer.Client_Search.CacheItemList.Clear()
            APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ContactLog.CacheItemList.Clear()
            APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Marks the menu counts for refresh next to the ContactLog action-count clear; the
            ' flag does not depend on the clears around it.
            APSV.IsRefreshMenuCount = True
            APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
            APSV.DataLayer.Engineer.CacheItemList.Clear()
            APSV.DataLayer.Issue.CacheItemList.Clear()
            APSV.DataLayer.Issue_List.CacheItemList.Clear()
            APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.IssueAction.CacheItemList.Clear()
            APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
            ' Job, engineer, machine, part and sales order caches follow, including their list and
            ' detail variants.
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
            ' The user, role and permission silos are cleared as well, so those lookups also
            ' reload.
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
            ' Scheduled-job and website-action caches are the last two cleared; a silo not listed
            ' here, such as DBUser_ForcedLogOut, keeps its entries.
            APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
            APSV.DataLayer.WebsiteAction.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
