' Empties the in-memory result caches of a wide set of data-layer entities, so later reads go back
' to the database instead of serving rows cached before a process changed them. The work is a
' single shared method with no state of its own. It touches only the CacheItemList collections
' held on APSV.DataLayer and one refresh flag on APSV. Each Clear stands alone, so the order of
' the calls only groups related entities.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUser_ClearPasswordReset
    Public Class CacheExpiry
        ''' <summary>
        ''' Shared, so callers need no instance. It takes no arguments and clears the same fixed
        ''' list every time, whatever the calling process actually changed.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            APSV.DataLayer.Client.CacheItemList.Clear()
            APSV.DataLayer.Client_List.CacheItemList.Clear()
            APSV.DataLayer.Client_Search.CacheItemList.Clear()
            APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.ContactLog.CacheItemList.Clear()
            APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Raises the menu-count refresh flag right after the action-count cache it relates to
            ' is emptied. Nothing in this method sets it back to False.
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
            ' From here the account, role, permission and SQL-login caches are emptied, along with
            ' the business-entity caches above.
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
            '</<---- scheduler processes
            APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
            APSV.DataLayer.WebsiteAction.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
