' Hands a fixed set of data-layer cache lists to the shared Clear helper, covering the address,
' client, contact, issue, job, machine, part, sales order, sale type, supplier and timesheet
' silos. Every list is read through Common.Helpers.APSV.DataLayer, so that object and each member
' used must exist when this runs. API.Execute calls it from its Finally block, so it runs after
' the delete procedure whether that call succeeded or failed.
Namespace Silos.Address_DeleteOrphans
Public Class CacheExpiry

#Region "Methods"

  ''' <summary>
  ''' The calls run in sequence without a Try. A Nothing member or a throw from the helper stops the
  ''' remaining lists from being passed and propagates through Execute's Finally.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()

    ' The Address_DeleteOrphans list that API declares is not among these, so its entries are left
    ' as they are.
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Address.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Client.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Client_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Client_Search.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Contact.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Contact_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Issue.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Issue_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Issue_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.IssueAction.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.IssueAction_List.CacheItemList)
    ' All job variants are listed, including the combined job-issue-action details, so every job
    ' view is treated the same way.
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Job.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Job_FullDetails.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Job_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Job_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.JobIssueAction_Details.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Machine.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Machine_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.MachineIssue.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Part_List.CacheItemList)
    ' The sales order block includes its line variants and the sale-type lookup keyed by sales
    ' order.
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.SalesOrderLine_GridList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.SalesOrderLine_Machine.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.SaleType_BySalesOrder.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Supplier.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Supplier_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Supplier_Search.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.Timesheet.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.TimesheetList.CacheItemList)
    ' This set matches the Address_Copy copy line for line. A list added to one should be added to
    ' the other so that both processes expire the same caches.
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.TimesheetSummary.CacheItemList)

  End Sub

#End Region

End Class
End Namespace
