Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos

    Namespace IssueAction
        ''' <summary>
        ''' Both methods clear the same caches, so no cached issue, job, machine issue or timesheet
        ''' list keeps serving rows from before an action changed. Clearing forces the next Get to
        ''' requery.
        ''' </summary>
        Public Class CacheExpiry


            ''' <summary>
            ''' Clears fifteen cache lists in a fixed order and rebuilds none of them. The cost of
            ''' refilling falls on the next read of each silo.
            ''' </summary>
            Public Shared Sub ExpireSaveRelatedCache()

                ' The issue and issue action lists, including the simple and list views, are
                ' emptied first.
                APSV.DataLayer.Issue.CacheItemList.Clear()
                APSV.DataLayer.Issue_List.CacheItemList.Clear()
                APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
                APSV.DataLayer.IssueAction.CacheItemList.Clear()
                APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
                ' All job views are emptied as well, from the single job to the engineer list and
                ' the issue action details, so none keeps rows from before the change.
                APSV.DataLayer.Job.CacheItemList.Clear()
                APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
                APSV.DataLayer.Job_List.CacheItemList.Clear()
                APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
                APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()
                APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
                ' Machine issue and all three timesheet caches are cleared too, so those reads
                ' requery as well.
                APSV.DataLayer.MachineIssue.CacheItemList.Clear()
                APSV.DataLayer.Timesheet.CacheItemList.Clear()
                APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
                APSV.DataLayer.TimesheetList.CacheItemList.Clear()

            End Sub


            ''' <summary>
            ''' Clears the same set as a save, so reads after a delete also requery.
            ''' </summary>
            Public Shared Sub ExpireDeleteRelatedCache()

                ' The same fifteen lists as ExpireSaveRelatedCache, written out separately. A silo
                ' added to one method is not cleared by the other unless it is added there too.
                APSV.DataLayer.Issue.CacheItemList.Clear()
                APSV.DataLayer.Issue_List.CacheItemList.Clear()
                APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
                APSV.DataLayer.IssueAction.CacheItemList.Clear()
                APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
                APSV.DataLayer.Job.CacheItemList.Clear()
                APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
                APSV.DataLayer.Job_List.CacheItemList.Clear()
                APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
                APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()
                APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
                APSV.DataLayer.MachineIssue.CacheItemList.Clear()
                APSV.DataLayer.Timesheet.CacheItemList.Clear()
                APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
                APSV.DataLayer.TimesheetList.CacheItemList.Clear()

            End Sub

        End Class
    End Namespace

End Namespace
