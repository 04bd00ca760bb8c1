Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.MachineRange_MergeDuplicate
#Region " Cache Expiry Class "

    ''' <summary>
    ''' Defines a class for the set of static methods that control the clearing of application cache
    ''' </summary>
    Public Class CacheExpiry

#Region " Static Methods "

        ''' <summary>
        ''' a procedure that will expire all the cached data associated with a process that has
        ''' just been completed, in other words data that is temporary in nature and not intended 
        ''' for longer term use by the system
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            'EXPIRE FROM ALL CACHE MEMORY BEARING IN MIND THAT SOME OF THIS DATA
            'MIGHT NOT BE CACHED BECAUSE ONLY ONE GET IS ALLOWED PER PAGE

            APSV.DataLayer.Issue.CacheItemList.Clear()
            ' Each list is cleared whichever process has finished, and the next Get for that silo
            ' goes back to the database. If one Clear throws, the lists after it keep their
            ' entries.
            APSV.DataLayer.Issue_List.CacheItemList.Clear()
            APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.IssueAction.CacheItemList.Clear()
            APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
            APSV.DataLayer.Job.CacheItemList.Clear()
            APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
            APSV.DataLayer.Job_List.CacheItemList.Clear()
            APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
            ' The single-machine cache that Machine.API.Get reads is emptied here too, so no
            ' machine entry survives a finished process.
            APSV.DataLayer.Machine.CacheItemList.Clear()
            APSV.DataLayer.Machine_List.CacheItemList.Clear()
            APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()
            APSV.DataLayer.MachineModel.CacheItemList.Clear()
            APSV.DataLayer.MachineRange.CacheItemList.Clear()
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
            ' The order of these calls does not matter, because no Clear depends on another.
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

        End Sub
#End Region

    End Class

#End Region

End Namespace
