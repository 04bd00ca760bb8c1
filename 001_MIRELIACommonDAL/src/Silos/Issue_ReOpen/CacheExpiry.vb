' Empties the cache item lists of the thirteen data-layer silos whose cached data can change when
' an issue is re-opened, covering issues, issue actions, jobs, machine issues and timesheets.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Issue_ReOpen
Public Class CacheExpiry
    ''' <summary>
    ''' Called by API.Execute after every run; another silo that depends on issue state needs its
    ''' own line here to be cleared.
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
        APSV.DataLayer.MachineIssue.CacheItemList.Clear()
        APSV.DataLayer.Timesheet.CacheItemList.Clear()
        APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
    End Sub
End Class
End Namespace
