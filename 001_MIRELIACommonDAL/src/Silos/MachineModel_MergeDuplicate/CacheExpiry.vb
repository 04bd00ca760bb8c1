' Empties the static cache lists of a fixed set of data-layer classes covering issues, jobs,
' machines, machine models, parts, sales orders and their lines, sale types and timesheets, so
' that their next reads go back to the database instead of returning cached rows. The one shared
' method keeps no state of its own and only calls Clear on each class's CacheItemList.
Imports MIRELIA.Common.DAL.Helpers.Extensions
Imports MIRELIA.Common.Helpers


Namespace Silos.MachineModel_MergeDuplicate

Public Class CacheExpiry


  ''' <summary>
  ''' Clears every cached item in each list, expired or not, so each listed class makes one database
  ''' round trip on its next read; a class not named here keeps serving its cached rows.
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
    APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()

    APSV.DataLayer.Machine.CacheItemList.Clear()
    APSV.DataLayer.Machine_List.CacheItemList.Clear()
    APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
    APSV.DataLayer.MachineIssue.CacheItemList.Clear()

    APSV.DataLayer.MachineModel.CacheItemList.Clear()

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
