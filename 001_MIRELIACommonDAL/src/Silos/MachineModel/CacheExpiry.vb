' Empties the in-memory caches of a fixed set of data-layer entities so that later reads go back
' to the database instead of returning stale rows. Both methods clear the same twenty-eight
' CacheItemList collections in the same order. Those collections cover issues, issue actions,
' jobs, machines, machine models, parts, sales orders and their lines, sale types and timesheets.
' Neither method takes arguments or checks anything first: every entry in each listed collection
' is dropped, whether or not it involved the record that changed. The two lists are separate
' copies, so adding or removing an entity in one does not change the other.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.MachineModel
Public Class CacheExpiry


  ''' <summary>
  ''' Clears whole collections rather than matching entries, so any cached list, summary or detail
  ''' view that could contain the saved data is dropped together with the single-record caches.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    APSV.DataLayer.Issue.CacheItemList.Clear()
    APSV.DataLayer.Issue_List.CacheItemList.Clear()
    APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.IssueAction.CacheItemList.Clear()
    APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
    APSV.DataLayer.Job.CacheItemList.Clear()
    APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
    APSV.DataLayer.Job_List.CacheItemList.Clear()
    APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
    APSV.DataLayer.Machine.CacheItemList.Clear()
    APSV.DataLayer.Machine_List.CacheItemList.Clear()
    APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.MachineIssue.CacheItemList.Clear()
    APSV.DataLayer.MachineModel.CacheItemList.Clear()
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
  End Sub


  ''' <summary>
  ''' Performs the same twenty-eight clears as ExpireSaveRelatedCache, for the delete path; a
  ''' collection left out of this list would keep serving rows for the deleted record.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    APSV.DataLayer.Issue.CacheItemList.Clear()
    APSV.DataLayer.Issue_List.CacheItemList.Clear()
    APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.IssueAction.CacheItemList.Clear()
    APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
    APSV.DataLayer.Job.CacheItemList.Clear()
    APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
    APSV.DataLayer.Job_List.CacheItemList.Clear()
    APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
    APSV.DataLayer.Machine.CacheItemList.Clear()
    APSV.DataLayer.Machine_List.CacheItemList.Clear()
    APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.MachineIssue.CacheItemList.Clear()
    APSV.DataLayer.MachineModel.CacheItemList.Clear()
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
  End Sub


End Class
End Namespace
