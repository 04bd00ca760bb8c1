' Empties the caches of the job, issue, issue action, timesheet and checklist silos, so reads
' after a checklist change reload from the database. Save calls ExpireSaveRelatedCache and Delete
' calls ExpireDeleteRelatedCache. Both clear the same fourteen lists reached through the shared
' APSV.DataLayer, including the JobCheckList list.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers.Extensions

Namespace Silos.JobCheckList

Public Class CacheExpiry

    ''' <summary>
    ''' Runs from Save's Finally block, so the lists are emptied whether the save succeeded or not.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        APSV.DataLayer.Issue.CacheItemList.Clear()
        APSV.DataLayer.Issue_List.CacheItemList.Clear()
        APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.IssueAction.CacheItemList.Clear()
        APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
        APSV.DataLayer.Job.CacheItemList.Clear()
        APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
        APSV.DataLayer.Job_List.CacheItemList.Clear()
        APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.JobCheckList.CacheItemList.Clear()
        APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
        APSV.DataLayer.MachineIssue.CacheItemList.Clear()
        APSV.DataLayer.Timesheet.CacheItemList.Clear()
        APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

    End Sub

    ''' <summary>
    ''' Clears exactly the same fourteen lists as ExpireSaveRelatedCache, and runs from Delete's
    ''' Finally block on every outcome.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

        APSV.DataLayer.Issue.CacheItemList.Clear()
        APSV.DataLayer.Issue_List.CacheItemList.Clear()
        APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.IssueAction.CacheItemList.Clear()
        APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
        APSV.DataLayer.Job.CacheItemList.Clear()
        APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
        APSV.DataLayer.Job_List.CacheItemList.Clear()
        APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
        APSV.DataLayer.JobCheckList.CacheItemList.Clear()
        APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
        APSV.DataLayer.MachineIssue.CacheItemList.Clear()
        APSV.DataLayer.Timesheet.CacheItemList.Clear()
        APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

    End Sub

End Class

End Namespace
