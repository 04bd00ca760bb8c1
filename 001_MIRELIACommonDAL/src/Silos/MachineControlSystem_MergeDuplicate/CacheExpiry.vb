Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers.APSV

Namespace Silos.MachineControlSystem_MergeDuplicate

Public Class CacheExpiry

  ''' <summary>
  ''' Clears whole lists, not entries for the merged IDs, so the next read of any listed silo goes
  ''' back to the database. A silo must be added here to be refreshed after a merge.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()

    DataLayer.Issue.CacheItemList.Clear()
    DataLayer.Issue_List.CacheItemList.Clear()
    DataLayer.Issue_SimpleList.CacheItemList.Clear()
    DataLayer.IssueAction.CacheItemList.Clear()
    DataLayer.IssueAction_List.CacheItemList.Clear()
    DataLayer.Job.CacheItemList.Clear()
    DataLayer.Job_FullDetails.CacheItemList.Clear()
    DataLayer.Job_List.CacheItemList.Clear()
    DataLayer.Job_SimpleList.CacheItemList.Clear()
    DataLayer.JobIssueAction_Details.CacheItemList.Clear()
    DataLayer.Machine.CacheItemList.Clear()
    DataLayer.Machine_List.CacheItemList.Clear()
    DataLayer.Machine_SimpleList.CacheItemList.Clear()
    DataLayer.MachineControlSystem.CacheItemList.Clear()
    DataLayer.MachineIssue.CacheItemList.Clear()
    DataLayer.Part_List.CacheItemList.Clear()
    DataLayer.Part_Search.CacheItemList.Clear()
    DataLayer.SalesOrder.CacheItemList.Clear()
    DataLayer.SalesOrder_List.CacheItemList.Clear()
    DataLayer.SalesOrderLine.CacheItemList.Clear()
    DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
    DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
    DataLayer.SalesOrderLine_List.CacheItemList.Clear()
    DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
    DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
    DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
    DataLayer.Timesheet.CacheItemList.Clear()
    DataLayer.TimesheetList.CacheItemList.Clear()
    DataLayer.TimesheetSummary.CacheItemList.Clear()

  End Sub

End Class
End Namespace
