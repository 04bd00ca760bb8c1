Imports MIRELIA.Common.Helpers

Namespace Silos.Supplier

    ''' <summary>
    ''' Shared helpers with no state of their own. Each Clear call empties one entity's static list
    ''' of cached query results so the next read goes back to the database.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Clears the same lists as ExpireDeleteRelatedCache except the four Client lists,
        ''' ContactLog_ActionCount and the two JobEngineer lists. It leaves IsRefreshMenuCount
        ''' alone. A new cached query that shows supplier data must be added here, in the delete
        ''' path, or in both.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            ' No supplier ID is passed to Clear, so each list is emptied whole, not just the
            ' entries for one supplier.
            Helpers.Extensions.Clear(Of Contact.CacheItem)(APSV.DataLayer.Contact.CacheItemList)
            ' Each call pairs a type argument with the list of the same entity, as
            ' Contact_SimpleList.CacheItem with Contact_SimpleList.CacheItemList. A new line must
            ' keep that pairing so the generic Clear gets the list's own item type.
            Helpers.Extensions.Clear(Of Contact_SimpleList.CacheItem)(APSV.DataLayer.Contact_SimpleList.CacheItemList)
            Helpers.Extensions.Clear(Of ContactLog.CacheItem)(APSV.DataLayer.ContactLog.CacheItemList)
            Helpers.Extensions.Clear(Of ContactLog_ActionList.CacheItem)(APSV.DataLayer.ContactLog_ActionList.CacheItemList)
            ' The entities run in alphabetical order here and in ExpireDeleteRelatedCache. Setting
            ' the two methods side by side therefore shows at once which lists only the delete
            ' path touches.
            Helpers.Extensions.Clear(Of Issue.CacheItem)(APSV.DataLayer.Issue.CacheItemList)
            Helpers.Extensions.Clear(Of Issue_List.CacheItem)(APSV.DataLayer.Issue_List.CacheItemList)
            Helpers.Extensions.Clear(Of Issue_SimpleList.CacheItem)(APSV.DataLayer.Issue_SimpleList.CacheItemList)
            Helpers.Extensions.Clear(Of IssueAction.CacheItem)(APSV.DataLayer.IssueAction.CacheItemList)
            Helpers.Extensions.Clear(Of IssueAction_List.CacheItem)(APSV.DataLayer.IssueAction_List.CacheItemList)
            ' In the delete path the two JobEngineer clears come straight after Job_SimpleList.
            ' Here JobIssueAction_Details follows it directly, which is one of the three places
            ' where the methods differ.
            Helpers.Extensions.Clear(Of Job.CacheItem)(APSV.DataLayer.Job.CacheItemList)
            Helpers.Extensions.Clear(Of Job_FullDetails.CacheItem)(APSV.DataLayer.Job_FullDetails.CacheItemList)
            Helpers.Extensions.Clear(Of Job_List.CacheItem)(APSV.DataLayer.Job_List.CacheItemList)
            Helpers.Extensions.Clear(Of Job_SimpleList.CacheItem)(APSV.DataLayer.Job_SimpleList.CacheItemList)
            Helpers.Extensions.Clear(Of JobIssueAction_Details.CacheItem)(APSV.DataLayer.JobIssueAction_Details.CacheItemList)
            ' The calls run one after another with no error handling. If any Clear throws, every
            ' list below it keeps its cached results and the exception passes to the caller of
            ' ExpireSaveRelatedCache.
            Helpers.Extensions.Clear(Of Machine.CacheItem)(APSV.DataLayer.Machine.CacheItemList)
            Helpers.Extensions.Clear(Of Machine_List.CacheItem)(APSV.DataLayer.Machine_List.CacheItemList)
            Helpers.Extensions.Clear(Of Machine_SimpleList.CacheItem)(APSV.DataLayer.Machine_SimpleList.CacheItemList)
            Helpers.Extensions.Clear(Of MachineIssue.CacheItem)(APSV.DataLayer.MachineIssue.CacheItemList)
            Helpers.Extensions.Clear(Of Part_List.CacheItem)(APSV.DataLayer.Part_List.CacheItemList)
            ' Sales order data is spread over nine lists, from SalesOrder down to
            ' SaleType_BySalesOrder, and both methods clear all nine. A new sales order query
            ' therefore has to be added in two places to keep the paths in step.
            Helpers.Extensions.Clear(Of SalesOrder.CacheItem)(APSV.DataLayer.SalesOrder.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrder_List.CacheItem)(APSV.DataLayer.SalesOrder_List.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine.CacheItem)(APSV.DataLayer.SalesOrderLine.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine_AncillaryList.CacheItem)(APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine_GridList.CacheItem)(APSV.DataLayer.SalesOrderLine_GridList.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine_List.CacheItem)(APSV.DataLayer.SalesOrderLine_List.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine_Machine.CacheItem)(APSV.DataLayer.SalesOrderLine_Machine.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine_SparePartList.CacheItem)(APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList)
            Helpers.Extensions.Clear(Of SaleType_BySalesOrder.CacheItem)(APSV.DataLayer.SaleType_BySalesOrder.CacheItemList)
            ' The supplier's own query lists are cleared along with the dependent ones, so a saved
            ' supplier is never served stale by its own lookups.
            Helpers.Extensions.Clear(Of Supplier.CacheItem)(APSV.DataLayer.Supplier.CacheItemList)
            ' Supplier_Search is emptied along with the list views, so search results cached
            ' before the save are dropped as well as the single-supplier entries.
            Helpers.Extensions.Clear(Of Supplier_List.CacheItem)(APSV.DataLayer.Supplier_List.CacheItemList)
            Helpers.Extensions.Clear(Of Supplier_Search.CacheItem)(APSV.DataLayer.Supplier_Search.CacheItemList)
            Helpers.Extensions.Clear(Of Supplier_SimpleList.CacheItem)(APSV.DataLayer.Supplier_SimpleList.CacheItemList)
            ' The three Timesheet lists close both methods. With them the save path has emptied 35
            ' lists in all, seven fewer than the delete path.
            Helpers.Extensions.Clear(Of Timesheet.CacheItem)(APSV.DataLayer.Timesheet.CacheItemList)
            Helpers.Extensions.Clear(Of TimesheetList.CacheItem)(APSV.DataLayer.TimesheetList.CacheItemList)
            Helpers.Extensions.Clear(Of TimesheetSummary.CacheItem)(APSV.DataLayer.TimesheetSummary.CacheItemList)

        End Sub

        ''' <summary>
        ''' A superset of the save path. Deleting a supplier also empties the Client,
        ''' ContactLog_ActionCount and JobEngineer lists, which a plain save does not.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            ' The Client lists are cleared first and only here. As far as these two methods go,
            ' the save path leaves them holding their cached results.
            Helpers.Extensions.Clear(Of Client.CacheItem)(APSV.DataLayer.Client.CacheItemList)
            Helpers.Extensions.Clear(Of Client_List.CacheItem)(APSV.DataLayer.Client_List.CacheItemList)
            Helpers.Extensions.Clear(Of Client_Search.CacheItem)(APSV.DataLayer.Client_Search.CacheItemList)
            Helpers.Extensions.Clear(Of Client_SimpleList.CacheItem)(APSV.DataLayer.Client_SimpleList.CacheItemList)
            ' From Contact down to the end, every list in ExpireSaveRelatedCache appears here as
            ' well, in the same order. ContactLog_ActionCount and the two JobEngineer lists are
            ' added in their alphabetical places.
            Helpers.Extensions.Clear(Of Contact.CacheItem)(APSV.DataLayer.Contact.CacheItemList)
            Helpers.Extensions.Clear(Of Contact_SimpleList.CacheItem)(APSV.DataLayer.Contact_SimpleList.CacheItemList)
            Helpers.Extensions.Clear(Of ContactLog.CacheItem)(APSV.DataLayer.ContactLog.CacheItemList)
            ' ContactLog_ActionCount is the one ContactLog list that the save path never clears.
            Helpers.Extensions.Clear(Of ContactLog_ActionCount.CacheItem)(APSV.DataLayer.ContactLog_ActionCount.CacheItemList)
            ' Set next to the ContactLog_ActionCount clear and only on delete, so menu counts are
            ' reloaded instead of showing the cached count.
            APSV.IsRefreshMenuCount = True
            ' The flag is a shared field on APSV that is only ever set to True in this class and
            ' never reset here, so it stays raised until other code changes it. It is written
            ' before the remaining clears run, so an exception further down still leaves it set.
            Helpers.Extensions.Clear(Of ContactLog_ActionList.CacheItem)(APSV.DataLayer.ContactLog_ActionList.CacheItemList)
            Helpers.Extensions.Clear(Of Issue.CacheItem)(APSV.DataLayer.Issue.CacheItemList)
            Helpers.Extensions.Clear(Of Issue_List.CacheItem)(APSV.DataLayer.Issue_List.CacheItemList)
            Helpers.Extensions.Clear(Of Issue_SimpleList.CacheItem)(APSV.DataLayer.Issue_SimpleList.CacheItemList)
            Helpers.Extensions.Clear(Of IssueAction.CacheItem)(APSV.DataLayer.IssueAction.CacheItemList)
            Helpers.Extensions.Clear(Of IssueAction_List.CacheItem)(APSV.DataLayer.IssueAction_List.CacheItemList)
            ' Job and Job_FullDetails are cleared in the same pass as the job list views. This
            ' empties the single-job caches and the list caches together.
            Helpers.Extensions.Clear(Of Job.CacheItem)(APSV.DataLayer.Job.CacheItemList)
            Helpers.Extensions.Clear(Of Job_FullDetails.CacheItem)(APSV.DataLayer.Job_FullDetails.CacheItemList)
            Helpers.Extensions.Clear(Of Job_List.CacheItem)(APSV.DataLayer.Job_List.CacheItemList)
            Helpers.Extensions.Clear(Of Job_SimpleList.CacheItem)(APSV.DataLayer.Job_SimpleList.CacheItemList)
            ' The JobEngineer lists are cleared only on delete, never on save.
            Helpers.Extensions.Clear(Of JobEngineer.CacheItem)(APSV.DataLayer.JobEngineer.CacheItemList)
            Helpers.Extensions.Clear(Of JobEngineer_List.CacheItem)(APSV.DataLayer.JobEngineer_List.CacheItemList)
            Helpers.Extensions.Clear(Of JobIssueAction_Details.CacheItem)(APSV.DataLayer.JobIssueAction_Details.CacheItemList)
            ' As in the save path, there is no error handling or locking here. A failing Clear
            ' ends the sub, and the lists after it, down to TimesheetSummary, stay as they were.
            Helpers.Extensions.Clear(Of Machine.CacheItem)(APSV.DataLayer.Machine.CacheItemList)
            Helpers.Extensions.Clear(Of Machine_List.CacheItem)(APSV.DataLayer.Machine_List.CacheItemList)
            Helpers.Extensions.Clear(Of Machine_SimpleList.CacheItem)(APSV.DataLayer.Machine_SimpleList.CacheItemList)
            Helpers.Extensions.Clear(Of MachineIssue.CacheItem)(APSV.DataLayer.MachineIssue.CacheItemList)
            Helpers.Extensions.Clear(Of Part_List.CacheItem)(APSV.DataLayer.Part_List.CacheItemList)
            ' The nine sales order lists from here to SaleType_BySalesOrder match the save path
            ' one for one.
            Helpers.Extensions.Clear(Of SalesOrder.CacheItem)(APSV.DataLayer.SalesOrder.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrder_List.CacheItem)(APSV.DataLayer.SalesOrder_List.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine.CacheItem)(APSV.DataLayer.SalesOrderLine.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine_AncillaryList.CacheItem)(APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine_GridList.CacheItem)(APSV.DataLayer.SalesOrderLine_GridList.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine_List.CacheItem)(APSV.DataLayer.SalesOrderLine_List.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine_Machine.CacheItem)(APSV.DataLayer.SalesOrderLine_Machine.CacheItemList)
            Helpers.Extensions.Clear(Of SalesOrderLine_SparePartList.CacheItem)(APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList)
            Helpers.Extensions.Clear(Of SaleType_BySalesOrder.CacheItem)(APSV.DataLayer.SaleType_BySalesOrder.CacheItemList)
            ' The supplier's own four lists come late in the order, after the sales order group.
            ' If any earlier clear throws, Supplier, Supplier_List, Supplier_Search and
            ' Supplier_SimpleList still hold entries for the deleted supplier.
            Helpers.Extensions.Clear(Of Supplier.CacheItem)(APSV.DataLayer.Supplier.CacheItemList)
            Helpers.Extensions.Clear(Of Supplier_List.CacheItem)(APSV.DataLayer.Supplier_List.CacheItemList)
            Helpers.Extensions.Clear(Of Supplier_Search.CacheItem)(APSV.DataLayer.Supplier_Search.CacheItemList)
            Helpers.Extensions.Clear(Of Supplier_SimpleList.CacheItem)(APSV.DataLayer.Supplier_SimpleList.CacheItemList)
            Helpers.Extensions.Clear(Of Timesheet.CacheItem)(APSV.DataLayer.Timesheet.CacheItemList)
            Helpers.Extensions.Clear(Of TimesheetList.CacheItem)(APSV.DataLayer.TimesheetList.CacheItemList)
            ' TimesheetSummary ends both methods. Counting from Client gives 42 clears here: the
            ' 35 of the save path plus the 4 Client lists, 1 ContactLog_ActionCount list and 2
            ' JobEngineer lists.
            Helpers.Extensions.Clear(Of TimesheetSummary.CacheItem)(APSV.DataLayer.TimesheetSummary.CacheItemList)

        End Sub

    End Class

End Namespace
