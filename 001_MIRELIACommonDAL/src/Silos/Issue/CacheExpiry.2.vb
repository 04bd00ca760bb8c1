' Clears whole cache lists held by other data-layer objects reached through APSV.DataLayer, so
' later reads go back to the database after an issue is saved or deleted. Each method empties
' every listed cache outright rather than removing single entries, so the lists must name every
' cached read that issue changes can make stale.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Issue
    Partial Public Class CacheExpiry

        ''' <summary>
        ''' Clears thirteen caches covering issues, issue actions, jobs, machine issues and
        ''' timesheets; a new cached read that depends on issue data must be added here to be
        ''' expired after a save.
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
            APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()
            APSV.DataLayer.Timesheet.CacheItemList.Clear()
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Same set as the save path plus JobEngineer_List, so a delete also drops cached job
        ''' engineer lists.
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
            APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()
            APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()
            APSV.DataLayer.Timesheet.CacheItemList.Clear()
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

        End Sub

    End Class
End Namespace
