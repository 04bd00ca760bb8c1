' Empties the cached item lists of the same fixed set of data-layer entities as the client
' contact-log expiry and raises the menu-count refresh flag. The supplier contact-log API calls it
' from the Finally of its Save, after the stored procedure has run or failed and before the
' connection is closed. As a result, these caches are dropped whether or not the save succeeded.
' The method holds no state and clears the shared caches in sequence.
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.ContactLog_Supplier
Public Class CacheExpiry

	''' <summary>
	''' Because Save calls this inside a Finally, an exception thrown here leaves Save in place of
	''' its returned result and skips the explicit CloseConn that follows; the Using block still
	''' disposes the connection.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		Common.Helpers.APSV.DataLayer.Client.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Client_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Client_Search.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.ContactLog.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
		' The flag is set mid-sequence, so clears that fail after this point still leave it
		' raised.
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
		' Supplier entries are dropped on every save attempt, including one whose failure is only
		' recorded on the result.
		Common.Helpers.APSV.DataLayer.Supplier.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Supplier_List.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Supplier_Search.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.Timesheet.CacheItemList.Clear()
		Common.Helpers.APSV.DataLayer.TimesheetList.CacheItemList.Clear()
		' Last clear: caches not named above keep their items after a save.
		Common.Helpers.APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
	End Sub

End Class
End Namespace
