Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers.APSV

Namespace Silos.MachineControlSystem_MergeDuplicate

''' <summary>
''' Holds one shared routine that empties the CacheItemList of each listed APSV data-layer silo,
''' covering issues, jobs, machines, parts, sales orders and timesheets. It keeps no state of its
''' own and takes no IDs, so one call resets every listed silo.
''' </summary>
Public Class CacheExpiry

  ''' <summary>
  ''' Clears whole lists, not entries for the merged IDs, so the next read of any listed silo goes
  ''' back to the database. A silo must be added here to be refreshed after a merge.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()

    ' The clears run one after another with no error handling, so an exception from any Clear
    ' leaves the silos below it still cached.
    APSV.DataLayer.Issue.CacheItemList.Clear()
    APSV.DataLayer.Issue_List.CacheItemList.Clear()
    APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.IssueAction.CacheItemList.Clear()
    APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
    ' The detail, list and simple-list views of a silo are each cleared, since each holds its own
    ' CacheItemList.
    APSV.DataLayer.Job.CacheItemList.Clear()
    APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
    APSV.DataLayer.Job_List.CacheItemList.Clear()
    APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
    APSV.DataLayer.Machine.CacheItemList.Clear()
    APSV.DataLayer.Machine_List.CacheItemList.Clear()
    APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.MachineControlSystem.CacheItemList.Clear()
    APSV.DataLayer.MachineIssue.CacheItemList.Clear()
    APSV.DataLayer.Part_List.CacheItemList.Clear()
    APSV.DataLayer.Part_Search.CacheItemList.Clear()
    ' SaleType_BySalesOrder is cleared with the sales-order silos.
    APSV.DataLayer.SalesOrder.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
    APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
    ' The timesheet silos end the list.
    APSV.DataLayer.Timesheet.CacheItemList.Clear()
    APSV.DataLayer.TimesheetList.CacheItemList.Clear()
    APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

  End Sub

End Class
End Namespace
