' Empties the result caches of the Address silo and of the other silos reached through
' APSV.DataLayer, so that reads after an address save go back to the database. Address API.Save
' calls ExpireSaveRelatedCache in its Finally block, so the caches are emptied whether or not the
' stored procedure succeeded. Each Get searches its own CacheItemList for a matching item and only
' runs a query when none is found, so an emptied list forces a fresh query on the next call.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Address
Public Class CacheExpiry

    ''' <summary>
    ''' Each list is cleared whole, which drops every cached parameter combination and not just the
    ''' entry for the saved AddressID. A silo left off this list keeps returning its cached result
    ''' until that item's ExpiryDateTime passes, as the sweep in the Address Get shows.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' As you change this procedure, you need to include the dependecies here
        APSV.DataLayer.Address.CacheItemList.Clear()
        APSV.DataLayer.Client.CacheItemList.Clear()
        APSV.DataLayer.Client_List.CacheItemList.Clear()
        APSV.DataLayer.Client_Search.CacheItemList.Clear()
        APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.Contact.CacheItemList.Clear()
        APSV.DataLayer.Contact_SimpleList.CacheItemList.Clear()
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
        APSV.DataLayer.Supplier.CacheItemList.Clear()
        APSV.DataLayer.Supplier_List.CacheItemList.Clear()
        APSV.DataLayer.Supplier_Search.CacheItemList.Clear()
        APSV.DataLayer.Timesheet.CacheItemList.Clear()
        APSV.DataLayer.TimesheetList.CacheItemList.Clear()
        APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

    End Sub

End Class
End Namespace
