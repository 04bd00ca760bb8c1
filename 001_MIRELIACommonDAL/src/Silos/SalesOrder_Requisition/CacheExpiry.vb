' Drops the cached query results of the silos that a sales order requisition can affect.
' ExpireProcessRelatedCache is called from the Finally block of SalesOrder_Requisition
' API.Execute, so a failed requisition clears the caches too. It empties the CacheItemList of each
' listed silo on APSV.DataLayer. For SaleType_BySalesOrder, this leaves Get with no entry to
' match, so its next call queries the database again.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.SalesOrder_Requisition
Public Class CacheExpiry
    ''' <summary>
    ''' Shared, so callers can expire these caches without holding an API instance. A silo whose
    ''' data a requisition changes needs its own clear line here, or it keeps serving cached rows
    ''' until they expire.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        'Issue
        APSV.DataLayer.Issue.CacheItemList.Clear()
        'Issue_List
        APSV.DataLayer.Issue_List.CacheItemList.Clear()
        'Issue_SimpleList
        APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
        'IssueAction
        APSV.DataLayer.IssueAction.CacheItemList.Clear()
        'IssueAction_List
        APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
        'Job
        APSV.DataLayer.Job.CacheItemList.Clear()
        'Job_FullDetails
        APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
        'Job_List
        APSV.DataLayer.Job_List.CacheItemList.Clear()
        'Job_SimpleList
        APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
        'JobIssueAction_Details
        APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
        'Machine
        APSV.DataLayer.Machine.CacheItemList.Clear()
        'Machine_List
        APSV.DataLayer.Machine_List.CacheItemList.Clear()
        'Machine_SimpleList
        APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
        'MachineIssue
        APSV.DataLayer.MachineIssue.CacheItemList.Clear()
        'Part_List
        APSV.DataLayer.Part_List.CacheItemList.Clear()
        'SalesOrder
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        'SalesOrder_List
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        'SalesOrderLine
        APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
        'SalesOrderLine_AncillaryList
        APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
        'SalesOrderLine_GridList
        APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
        'SalesOrderLine_List
        APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
        'SalesOrderLine_Machine
        APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
        'SalesOrderLine_SparePartList
        APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
        'SaleType_BySalesOrder
        APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
        'Timesheet
        APSV.DataLayer.Timesheet.CacheItemList.Clear()
        'TimesheetList
        APSV.DataLayer.TimesheetList.CacheItemList.Clear()
        'TimesheetSummary
        APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
    End Sub
End Class
End Namespace
