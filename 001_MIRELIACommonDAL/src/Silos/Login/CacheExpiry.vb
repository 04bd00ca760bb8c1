' Empties the cached results of many data-layer silos, from clients, issues, jobs, machines and
' sales orders to users, permissions and sessions, and raises the flag asking for menu counts to
' be refreshed. It is shared and keeps no state of its own. The login Execute calls it from its
' Finally block, so it runs after every login attempt, successful or not.
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Login
    Public Class CacheExpiry

        ''' <summary>
        ''' Clears the caches one after another with no lock around the whole sequence, so nothing
        ''' here stops other code from refilling an earlier cache before the later ones are cleared.
        ''' Any cache not listed keeps its entries.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            ' Each line needs its DataLayer member to exist; a member that is Nothing raises
            ' NullReferenceException and stops the remaining clears.
            Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Client_Search.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.ContactLog.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear
            ' Set right after the action-count cache is emptied, marking menu counts for refresh;
            ' this method only ever sets the flag to True.
            Common.Helpers.APSV.IsRefreshMenuCount=True
            Common.Helpers.APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Engineer.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Issue.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Issue_List.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.IssueAction.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.IssueAction_List.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Job.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Job_FullDetails.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Job_List.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Job_SimpleList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.JobEngineer.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.JobEngineer_List.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Machine.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Machine_List.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.MachineIssue.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Part_List.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Timesheet.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.TimesheetList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.TimesheetSummary.CacheItemList.Clear
            ' User, permission and session caches follow, so a changed login or role is not served
            ' from entries cached before the procedure ran.
            Common.Helpers.APSV.DataLayer.DBUser.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.DBUser_List.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.DBUserPermission.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
            ' LoginSession and UnauthorisedSession are also the two caches that the overnight
            ' session process clears.
            Common.Helpers.APSV.DataLayer.LoginSession.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Permissions.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.Permissions_Web.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.DBScheduleJob.CacheItemList.Clear
            Common.Helpers.APSV.DataLayer.WebsiteAction.CacheItemList.Clear
        End Sub

    End Class
End Namespace
