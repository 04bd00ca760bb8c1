' Passes a fixed set of data-layer cache lists to the shared Clear helper in one call. The lists
' cover addresses, clients, contacts, issues and their actions, jobs, machines, parts, sales
' orders and their lines, sale types, suppliers and timesheets. Each list is reached through
' Common.Helpers.APSV.DataLayer, so that object and every member named here must be set before the
' method runs. It takes no arguments and returns nothing, so a caller gets no report of which
' lists were handled.
Namespace Silos.Address_Copy
Public Class CacheExpiry

#Region "Methods"

  ''' <summary>
  ''' The calls run in the written order with no error handling. If one member is Nothing or the
  ''' helper throws, the lists after it are not passed, and the exception goes back to the caller.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()

    ' No list named after Address_Copy itself is among those passed. Only the general Address list
    ' is.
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
    ' All four job variants are passed together, as are the machine variants below them, so each
    ' entity's single, list and simple-list views are handled alike.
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
    ' The sales order, its six line variants and the sale-type lookup keyed by sales order are
    ' passed as one block.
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
    ' A list that must follow this process has to be added here and also in the
    ' Address_DeleteOrphans copy, which passes the same set in the same order.
    DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.TimesheetSummary.CacheItemList)

  End Sub

#End Region

End Class
End Namespace
