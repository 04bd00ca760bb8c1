' Empties the in-memory cache lists held on APSV.DataLayer after a record is saved or deleted, so
' that later reads cannot be served from entries cached before the change. Both shared subs take
' no arguments and walk the same entity groups in the same order, so every listed cache is dropped
' whatever record actually changed. They differ only in the login-session cache, which the delete
' path clears and the save path leaves alone. Each also raises APSV.IsRefreshMenuCount, the only
' shared state touched apart from the caches themselves.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUser
    ''' <summary>
    ''' Holds no state of its own; callers reach both subs through the class name after a write has
    ''' finished.
    ''' </summary>
    Public Class CacheExpiry

#Region "Expire Cache"
        ''' <summary>
        ''' Call after a save. Clears everything the delete path clears except LoginSession, so
        ''' existing sessions survive ordinary edits. The clears run one after another with no error
        ''' handling, so an exception from any one leaves every later list in this sub uncleared.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            'Do not add any search related caches here. Those dont need to be cleared on save.


            '********************'
            '** CACHE CLEAN UP **'
            '********************'
            'Client
            APSV.DataLayer.Client.CacheItemList.Clear()
            ' List, search and simple-list shapes are cached in their own lists apart from the
            ' single-record cache, so each must be cleared on its own or a changed client would
            ' still show in older results.
            APSV.DataLayer.Client_List.CacheItemList.Clear()
            APSV.DataLayer.Client_Search.CacheItemList.Clear()
            APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()

            'Contact Log
            APSV.DataLayer.ContactLog.CacheItemList.Clear()
            APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Raised only once the action-count cache is already empty, so code reacting to this
            ' flag finds no old count left to reuse.
            APSV.IsRefreshMenuCount = True
            APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()

            'Engineer
            APSV.DataLayer.Engineer.CacheItemList.Clear()

            'Issue
            APSV.DataLayer.Issue.CacheItemList.Clear()
            ' Issue list views are cached separately from the issue record and are dropped with
            ' it.
            APSV.DataLayer.Issue_List.CacheItemList.Clear()
            APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()

            'IssueAction
            APSV.DataLayer.IssueAction.CacheItemList.Clear()
            APSV.DataLayer.IssueAction_List.CacheItemList.Clear()

            'Job
            APSV.DataLayer.Job.CacheItemList.Clear()
            ' Job data is cached in four shapes here; leaving any one out keeps that view out of
            ' step with the others after a change.
            APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
            APSV.DataLayer.Job_List.CacheItemList.Clear()
            APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()

            'JobEngineer
            APSV.DataLayer.JobEngineer.CacheItemList.Clear()
            ' Engineer assignments per job have both a record cache and a list cache, and both go
            ' together.
            APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()

            'JobIssueAction
            APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()

            'Machine
            APSV.DataLayer.Machine.CacheItemList.Clear()
            ' Machine record, list and simple-list caches are cleared as one group.
            APSV.DataLayer.Machine_List.CacheItemList.Clear()
            APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()

            'Machine Issue
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()

            'Part
            APSV.DataLayer.Part_List.CacheItemList.Clear()

            'SalesOrder
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            ' Order header caches come before the line caches below, though nothing in this sub
            ' depends on that order.
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()

            'SalesOrderLine
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            ' Order lines are cached in six separate views; a new view added elsewhere must also
            ' be cleared here and in ExpireDeleteRelatedCache.
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()

            'SaleType_BySalesOrder
            APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()

            'Timesheet
            APSV.DataLayer.Timesheet.CacheItemList.Clear()
            ' Timesheet list and summary are derived views held apart from the timesheet record
            ' cache.
            APSV.DataLayer.TimesheetList.CacheItemList.Clear()
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

            'DBUser 
            APSV.DataLayer.DBUser.CacheItemList.Clear()
            ' The pending-email lookups are cached apart from the user record, so they are dropped
            ' together with it to keep them in step.
            APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_List.CacheItemList.Clear()
            APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            ' Per-user permission data sits in its own cache beside the user lists and is cleared
            ' with them.
            APSV.DataLayer.DBUserPermission.CacheItemList.Clear()

            'DBUserRoleSecurity
            APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            ' Role security has a record cache and a list cache, both cleared here.
            APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()

            'LoginSession - DO NOT EXPIRE THIS CACHE ON SAVE !!!!

            'Permissions
            APSV.DataLayer.Permissions.CacheItemList.Clear()
            ' Both permission caches are cleared so that the web permission view and the general
            ' one stay in step.
            APSV.DataLayer.Permissions_Web.CacheItemList.Clear()

            'SQLDetails
            APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            ' Invalid and missing SQL user checks are cached results and are dropped so they are
            ' worked out again after a change.
            APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()

            'UnauthorisedSession
            APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()

            'Config
            APSV.DataLayer.Config.CacheItemList.Clear()
            ' Config is cached as the main record plus two derived lists; all three go together.
            APSV.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
            APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear()

            'DBSchedule
            APSV.DataLayer.DBSchedule.CacheItemList.Clear()

            'DBScheduleJob
            APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()

            'DBScheduler
            APSV.DataLayer.DBScheduler_List.CacheItemList.Clear()

            'ErrorLog
            APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()

            'WebsiteAction
            APSV.DataLayer.WebsiteAction.CacheItemList.Clear()
        End Sub
        ''' <summary>
        ''' Call after a delete. Same sequence as ExpireSaveRelatedCache plus the LoginSession
        ''' cache, so the two lists must be kept in step by hand: an entity added to only one leaves
        ''' stale data after the other kind of change. As in the save path, an exception from any
        ''' clear stops the rest.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            'Do not add any search related caches here. Those dont need to be cleared on save.


            '********************'
            '** CACHE CLEAN UP **'
            '********************'
            'Client
            APSV.DataLayer.Client.CacheItemList.Clear()
            ' Client list, search and simple-list caches are dropped apart from the record cache,
            ' the same as in the save path.
            APSV.DataLayer.Client_List.CacheItemList.Clear()
            APSV.DataLayer.Client_Search.CacheItemList.Clear()
            APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()

            'Contact Log
            APSV.DataLayer.ContactLog.CacheItemList.Clear()
            APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
            ' Set after the action-count clear above, matching the save path, so the flag never
            ' points at a count still held in cache.
            APSV.IsRefreshMenuCount = True
            APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()

            'Engineer
            APSV.DataLayer.Engineer.CacheItemList.Clear()

            'Issue
            APSV.DataLayer.Issue.CacheItemList.Clear()
            APSV.DataLayer.Issue_List.CacheItemList.Clear()
            APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()

            'IssueAction
            APSV.DataLayer.IssueAction.CacheItemList.Clear()
            APSV.DataLayer.IssueAction_List.CacheItemList.Clear()

            'Job
            APSV.DataLayer.Job.CacheItemList.Clear()
            ' All four job cache shapes are cleared, the same as on save.
            APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
            APSV.DataLayer.Job_List.CacheItemList.Clear()
            APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()

            'JobEngineer
            APSV.DataLayer.JobEngineer.CacheItemList.Clear()
            APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()

            'JobIssueAction
            APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()

            'Machine
            APSV.DataLayer.Machine.CacheItemList.Clear()
            APSV.DataLayer.Machine_List.CacheItemList.Clear()
            APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()

            'Machine Issue
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()

            'Part
            APSV.DataLayer.Part_List.CacheItemList.Clear()

            'SalesOrder
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()

            'SalesOrderLine
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            ' Same six order-line views as on save.
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()

            'SaleType_BySalesOrder
            APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()

            'Timesheet
            APSV.DataLayer.Timesheet.CacheItemList.Clear()
            APSV.DataLayer.TimesheetList.CacheItemList.Clear()
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

            'DBUser 
            APSV.DataLayer.DBUser.CacheItemList.Clear()
            ' Pending-email lookups are cleared together with the user record, as on save.
            APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            APSV.DataLayer.DBUser_List.CacheItemList.Clear()
            APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            APSV.DataLayer.DBUserPermission.CacheItemList.Clear()

            'DBUserRoleSecurity
            APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
            ' Cleared just before the login-session cache, the one entry this sub adds over the
            ' save path.
            APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()

            'LoginSession
            APSV.DataLayer.LoginSession.CacheItemList.Clear()

            'Permissions
            APSV.DataLayer.Permissions.CacheItemList.Clear()
            ' Web permissions are cleared next to the general permission cache to keep both views
            ' in step.
            APSV.DataLayer.Permissions_Web.CacheItemList.Clear()

            'SQLDetails
            APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            ' Cached SQL user checks are dropped so they are worked out again after the delete.
            APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()

            'UnauthorisedSession
            APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()

            'Config
            APSV.DataLayer.Config.CacheItemList.Clear()
            ' Derived config lists are cleared with the main config cache, the same as in the save
            ' path.
            APSV.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
            APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear()

            'DBSchedule
            APSV.DataLayer.DBSchedule.CacheItemList.Clear()

            'DBScheduleJob
            APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()

            'DBScheduler
            APSV.DataLayer.DBScheduler_List.CacheItemList.Clear()

            'ErrorLog
            APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()

            'WebsiteAction
            APSV.DataLayer.WebsiteAction.CacheItemList.Clear()
        End Sub
#End Region

    End Class
End Namespace
