' Empties the cache lists of thirty entries under APSV.DataLayer in one shared call, covering
' issue, job, machine, part, sales order, sale type and timesheet data. It keeps no state of its
' own, returns nothing and refills none of the lists.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Machine_Transfer
Public Class CacheExpiry

    ''' <summary>
    ''' Shared, so it runs without an instance and touches only the lists reached through
    ''' APSV.DataLayer; whatever those lists held is gone once it returns.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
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
        ' Only the list and search entries are cleared for part data.
        APSV.DataLayer.Part_List.CacheItemList.Clear()
        APSV.DataLayer.Part_Search.CacheItemList.Clear()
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
