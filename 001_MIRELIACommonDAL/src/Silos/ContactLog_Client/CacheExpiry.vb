' Empties the cached item lists of a fixed set of data-layer entities (clients, contact logs,
' issues, jobs, machines, parts, sales orders and lines, suppliers and timesheets) and raises the
' menu-count refresh flag. The single shared method keeps no state of its own. It works only on
' the shared data-layer caches, one statement after another, with no locking of its own across the
' lists.
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.ContactLog_Client
Public Class CacheExpiry

	''' <summary>
	''' Each call clears every listed cache and sets the flag again, whatever was cached before, so
	''' callers need no check or ordering before invoking it.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		' The statements run in order with no error handling here: if one Clear throws, the
		' exception reaches the caller and every list after it keeps its entries.
		Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Client_Search.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.ContactLog.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
		' The flag is set between the two contact-log clears, so a failure in a later Clear still
		' leaves it raised. It is only ever set here, never reset.
		Common.Helpers.APSV.IsRefreshMenuCount = True
		Common.Helpers.APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Issue.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Issue_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.IssueAction.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Job.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Job_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Machine.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Machine_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.MachineIssue.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Part_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Supplier.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Supplier_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Supplier_Search.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Timesheet.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.TimesheetList.CacheItemList.Clear()
		' The timesheet caches end the sequence; any entity cache not named in this method keeps
		' its items across the call.
		Common.Helpers.APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
	End Sub

End Class
End Namespace
