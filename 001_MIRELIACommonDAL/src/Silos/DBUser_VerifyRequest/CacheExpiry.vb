Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUser_VerifyRequest
  ''' <summary>
  ''' Clears the cached rows of every silo listed below, not only the user silos, so the next Get on
  ''' each of these silos goes back to the database. A silo that caches data but is left out of this
  ''' list keeps serving its old rows after the process runs.
  ''' </summary>
  Public Class CacheExpiry
    ''' <summary>
    ''' Each clear stands alone and does not depend on the others, so the order of the lines has no
    ''' effect. The notes above each line name the stored procedures whose changes make that silo's
    ''' rows out of date.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      'Related stored procedures are:
      'usp_Client_Insert, usp_Client_Update, usp_Client_Delete
      APSV.DataLayer.Client.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Client_Insert, usp_Client_Update, usp_Client_Delete
      APSV.DataLayer.Client_List.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Client_Insert, usp_Client_Update, usp_Client_Delete
      APSV.DataLayer.Client_Search.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Client_Insert, usp_Client_Update, usp_Client_Delete
      APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_ContactLog_Insert, usp_ContactLog_Update, usp_ContactLog_Delete
      APSV.DataLayer.ContactLog.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_ContactLog_Insert, usp_ContactLog_Update, usp_ContactLog_Delete
      APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
      ' This is the only step here that is not a cache clear. Keep it next to the
      ' ContactLog_ActionCount clear when moving lines, so the menu counts and the action-count
      ' silo are refreshed together.
      APSV.IsRefreshMenuCount = True
      'Related stored procedures are:
      'usp_ContactLog_Insert, usp_ContactLog_Update, usp_ContactLog_Delete
      APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Engineer_Insert, usp_Engineer_Update, usp_Engineer_Delete
      APSV.DataLayer.Engineer.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Issue_Insert, usp_Issue_Update, usp_Issue_Delete
      APSV.DataLayer.Issue.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Issue_Insert, usp_Issue_Update, usp_Issue_Delete
      APSV.DataLayer.Issue_List.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Issue_Insert, usp_Issue_Update, usp_Issue_Delete
      APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_IssueAction_Insert, usp_IssueAction_Update, usp_IssueAction_Delete
      APSV.DataLayer.IssueAction.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_IssueAction_Insert, usp_IssueAction_Update, usp_IssueAction_Delete
      APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Job_Insert, usp_Job_Update, usp_Job_Delete
      APSV.DataLayer.Job.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Job_Insert, usp_Job_Update, usp_Job_Delete, usp_JobEngineer_SaveAll
      'usp_Machine_Insert, usp_Machine_Update,usp_Machine_Delete, usp_MachineIssue_SaveAll, usp_ContactLog_Insert, usp_ContactLog_Update, usp_ContactLog_Delete
      'usp_Issue_Insert, usp_Issue_Update, usp_Issue_Delete
      'usp_IssueAction_Insert, usp_IssueAction_Update, usp_IssueAction_Delete
      APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Job_Insert, usp_Job_Update, usp_Job_Delete
      APSV.DataLayer.Job_List.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Job_Insert, usp_Job_Update, usp_Job_Delete
      APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_JobEngineer_SaveAll
      APSV.DataLayer.JobEngineer.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_JobEngineer_SaveAll
      APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_IssueAction_Insert, usp_IssueAction_Update, usp_IssueAction_Delete
      'usp_Issue_Insert, usp_Issue_Update, usp_Issue_Delete
      APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Machine_Insert, usp_Machine_Update,usp_Machine_Delete, usp_MachineIssue_SaveAll
      APSV.DataLayer.Machine.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Machine_Insert, usp_Machine_Update,usp_Machine_Delete, usp_MachineIssue_SaveAll
      APSV.DataLayer.Machine_List.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Machine_Insert, usp_Machine_Update,usp_Machine_Delete, usp_MachineIssue_SaveAll
      APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Machine_Insert, usp_Machine_Update,usp_Machine_Delete, usp_MachineIssue_SaveAll
      APSV.DataLayer.MachineIssue.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Machine_Insert, usp_Machine_Update,usp_Machine_Delete, usp_MachineIssue_SaveAll, usp_ContactLog_Insert, usp_ContactLog_Update, usp_ContactLog_Delete
      APSV.DataLayer.Part_List.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_SalesOrder_Insert, usp_SalesOrder_Update,usp_SalesOrder_Delete, usp_SalesOrderLine_*_SaveAll, usp_SalesOrderLine_Ancillary_Insert, usp_SalesOrderLine_Ancillary_Update,usp_SalesOrderLine_Ancillary_Delete
      APSV.DataLayer.SalesOrder.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_SalesOrder_Insert, usp_SalesOrder_Update,usp_SalesOrder_Delete, usp_SalesOrderLine_*_SaveAll, usp_SalesOrderLine_Ancillary_Insert, usp_SalesOrderLine_Ancillary_Update,usp_SalesOrderLine_Ancillary_Delete
      APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_SalesOrderLine_*_SaveAll
      APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_SalesOrderLine_Ancillary_Insert, usp_SalesOrderLine_Ancillary_Update,usp_SalesOrderLine_Ancillary_Delete, 
      'usp_SalesOrderLine_Grid_SaveAll
      APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_SalesOrderLine_Grid_SaveAll
      APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_SalesOrderLine_Ancillary_Insert, usp_SalesOrderLine_Ancillary_Update,usp_SalesOrderLine_Ancillary_Delete, 
      'usp_SalesOrderLine_Grid_SaveAll, usp_SalesOrderLine_Spare_SaveAll
      APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_SalesOrderLine_Machine_SaveAll
      APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_SalesOrderLine_Ancillary_Insert, usp_SalesOrderLine_Ancillary_Update,usp_SalesOrderLine_Ancillary_Delete, OR
      'usp_SalesOrderLine_Spare_SaveAll
      APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_SaleType_SaveBySalesOrder_SaveAll
      APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Timesheet_Insert, usp_Timesheet_Update, usp_Timesheet_Delete,
      'usp_TimesheetEngineerBottom2DateRange_SaveAll
      APSV.DataLayer.Timesheet.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Timesheet_Insert, usp_Timesheet_Update, usp_Timesheet_Delete,
      'usp_TimesheetEngineerBottom2DateRange_SaveAll
      APSV.DataLayer.TimesheetList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_Timesheet_Insert, usp_Timesheet_Update, usp_Timesheet_Delete,
      'usp_TimesheetEngineerBottom2DateRange_SaveAll
      APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
      ' DBUser has no related-procedure note, but it is still cleared on every run.
      APSV.DataLayer.DBUser.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_sysDBUser_ResetAllPasswords
      APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_sysTwoFactorEmail_Insert, usp_sysTwoFactorEmail_Update, usp_sysTwoFactorEmail_Delete
      APSV.DataLayer.DBUser_IsTwoFactorEmailPending.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_sysDBUser_VerifyEmailInput, usp_sysDBUser_VerifyEmailRequest
      APSV.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_sysDBUser_Insert, usp_sysDBUser_Update, usp_sysDBUser_Delete
      'usp_sysDBUser_PasswordSave
      'usp_sysDBUser_VerifyEmailRequest
      'usp_sysDBUser_ResetAllPasswords
      APSV.DataLayer.DBUser_List.CacheItemList.Clear()
      ' DBUser_SimpleList also has no note and is cleared on every run, like DBUser_List above it.
      APSV.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_sysDBUser_Insert, usp_sysDBUser_Update, usp_sysDBUser_Delete
      APSV.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_sysDBUserPermission_Insert, usp_sysDBUserPermission_Delete
      APSV.DataLayer.DBUserPermission.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_sysDBUserRoleSecurity_Insert, usp_sysDBUserRoleSecurity_Update, usp_sysDBUserRoleSecurity_Delete
      APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_sysDBUserRoleSecurity_Insert, usp_sysDBUserRoleSecurity_Update, usp_sysDBUserRoleSecurity_Delete
      APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
      ' Permissions and Permissions_Web are cleared one after the other, so after this process
      ' neither can serve permissions that were cached earlier.
      APSV.DataLayer.Permissions.CacheItemList.Clear()
      APSV.DataLayer.Permissions_Web.CacheItemList.Clear()
      'usp_sysSQLUser_InvalidInsert, usp_sysSQLUser_Invalid*_SaveAll, usp_sysSQLUser_Invalid*_Delete
      APSV.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
      'Related stored procedures are:
      'usp_sysSQLUser_Insert, usp_sysSQLUser_*_SaveAll, usp_sysSQLUser_*_Delete
      APSV.DataLayer.SQLUser_Missing.CacheItemList.Clear()
      ' UnauthorisedSession has no related-procedure note and is cleared on every run.
      APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()

      'Related stored procedures are:
      'usp_sysConfig_Save
      'usp_sysConfig_Delete
      APSV.DataLayer.Config.CacheItemList.Clear()
      'PLEASE NOTE: This silo is populated from usp_sysConfig... stored procedures only and does not require its own
      'usp_sysConfig_SMSAlertRecipientList_SaveAll
      APSV.DataLayer.Config_SMSAlertRecipientList.CacheItemList.Clear()
      'usp_Config_UpdateScriptInsert, usp_Config_UpdateScriptDelete
      APSV.DataLayer.Config_UpdateScript.CacheItemList.Clear()
      'usp_sysDBSchedule_Insert, usp_sysDBSchedule_Update, usp_sysDBSchedule_Delete,
      'usp_sysDBSchedulerJob_*_SaveAll
      APSV.DataLayer.DBSchedule.CacheItemList.Clear()
      'usp_sysDBSchedulerJob_Insert, usp_sysDBSchedulerJob_Update, usp_sysDBSchedulerJob_Delete, 
      'usp_sysDBSchedulerJob_*_SaveAll
      APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
      'usp_sysDBScheduler_Start, usp_sysDBScheduler_Stop
      APSV.DataLayer.DBScheduler_List.CacheItemList.Clear()
      ' ErrorLog_SQLTimeoutAlertText lists no procedure and is cleared on every run.
      APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()

      'Related stored procedures are:
      'usp_System_SaveWebsiteAction
      APSV.DataLayer.WebsiteAction.CacheItemList.Clear()
    End Sub
  End Class
End Namespace
