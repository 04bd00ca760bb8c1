' Empties the cache lists of DeliveryOption and of the other data layer areas reached through
' APSV.DataLayer, so later reads find no cached entries. DeliveryOption's API calls
' ExpireSaveRelatedCache from the Finally of Save and ExpireDeleteRelatedCache from the Finally of
' Delete, so clearing happens whether or not the procedure succeeded. The two methods clear the
' same 28 lists in the same order and keep no state of their own.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DeliveryOption
''' <summary>
''' Holds only shared methods, so nothing needs to be constructed.
''' </summary>
Public Class CacheExpiry

#Region " Cache Expiry Methods "

    ''' <summary>
    ''' Keep this in step with ExpireDeleteRelatedCache, which clears the same 28 lists. A list
    ''' missing from either method keeps its cached entries after that operation.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' DeliveryOption's own list comes first; the rest belong to other areas whose cached data
        ' is cleared alongside it.
        APSV.DataLayer.DeliveryOption.CacheItemList.Clear()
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
    ''' Called from Delete's Finally; clears exactly the lists ExpireSaveRelatedCache does.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
        APSV.DataLayer.DeliveryOption.CacheItemList.Clear()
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

#End Region

End Class
End Namespace
