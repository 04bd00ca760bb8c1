' Empties the cached result lists held by many APSV.DataLayer members, so rows cached before a
' save or delete are not served afterward. The class holds no state of its own. Each method walks
' the same fixed set of data-layer members in the same order and clears each one's CacheItemList.
' The two methods differ only in name, so callers pick by the kind of change they made. Any new
' cached list has to be added to both to keep save and delete in step.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Region
''' <summary>
''' Has only shared members and no fields, so no instance is needed and any caller with access to
''' APSV.DataLayer can use it.
''' </summary>
Public Class CacheExpiry
  ''' <summary>
  ''' Clears every listed cache unconditionally, not just entries for one record, so the next read
  ''' of any of these sets starts from an empty list.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    'Expire all Cache related to Save
    APSV.DataLayer.Client.CacheItemList.Clear()
    ' The list-style views of a type (_List, _Search, _SimpleList) are cleared alongside its
    ' single-item cache, so no derived view keeps rows that the base cache has dropped.
    APSV.DataLayer.Client_List.CacheItemList.Clear()
    APSV.DataLayer.Client_Search.CacheItemList.Clear()
    APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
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
    APSV.DataLayer.Part_List.CacheItemList.Clear()
    ' The Region member's own cache sits in the same run, so it is emptied together with the
    ' caches of all the other types.
    APSV.DataLayer.Region.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
    APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
    APSV.DataLayer.Supplier.CacheItemList.Clear()
    APSV.DataLayer.Supplier_List.CacheItemList.Clear()
    APSV.DataLayer.Supplier_Search.CacheItemList.Clear()
    APSV.DataLayer.Timesheet.CacheItemList.Clear()
    APSV.DataLayer.TimesheetList.CacheItemList.Clear()
    APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' Clears exactly the same members as ExpireSaveRelatedCache, so after either call every listed
  ''' cache is empty.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    'Expire all Cache related to Delete
    APSV.DataLayer.Client.CacheItemList.Clear()
    APSV.DataLayer.Client_List.CacheItemList.Clear()
    APSV.DataLayer.Client_Search.CacheItemList.Clear()
    APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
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
    APSV.DataLayer.Part_List.CacheItemList.Clear()
    ' As in the save path, the Region cache is emptied here along with every other listed member.
    APSV.DataLayer.Region.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder.CacheItemList.Clear()
    APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
    APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
    APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
    APSV.DataLayer.Supplier.CacheItemList.Clear()
    APSV.DataLayer.Supplier_List.CacheItemList.Clear()
    APSV.DataLayer.Supplier_Search.CacheItemList.Clear()
    APSV.DataLayer.Timesheet.CacheItemList.Clear()
    APSV.DataLayer.TimesheetList.CacheItemList.Clear()
    APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
  End Sub
End Class
End Namespace
