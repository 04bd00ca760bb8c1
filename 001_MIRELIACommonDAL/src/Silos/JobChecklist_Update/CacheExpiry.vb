' Empties the cache lists of fifteen data-layer entries (issues, issue actions, jobs, the job
' checklist, machine installation and issue details, and timesheets), so the items cached for them
' before the call are dropped.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.JobChecklist_Update
Public Class CacheExpiry

''' <summary>
''' Unlike the JobEngineer save and delete expiry, this leaves the JobEngineer, JobEngineer_List and
''' TimesheetList caches in place but also clears JobCheckList and MachineInstallationDetails.
''' </summary>
Public Shared Sub ExpireProcessRelatedCache()

    'Issue
    APSV.DataLayer.Issue.CacheItemList.Clear()

    'Issue_List
    APSV.DataLayer.Issue_List.CacheItemList.Clear()

    'Issue_SimpleList
    APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()

    'IssueAction
    APSV.DataLayer.IssueAction.CacheItemList.Clear()

    'IssueAction_List
    APSV.DataLayer.IssueAction_List.CacheItemList.Clear()

    'Job
    APSV.DataLayer.Job.CacheItemList.Clear()

    'Job_FullDetails
    APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()

    'Job_List
    APSV.DataLayer.Job_List.CacheItemList.Clear()

    'Job_SimpleList
    APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()

    'JobCheckList
    APSV.DataLayer.JobCheckList.CacheItemList.Clear()

    'JobIssueAction_Details
    APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()

    'MachineInstallationDetails
    APSV.DataLayer.MachineInstallationDetails.CacheItemList.Clear()

    'MachineIssue
    APSV.DataLayer.MachineIssue.CacheItemList.Clear()

    'Timesheet
    APSV.DataLayer.Timesheet.CacheItemList.Clear()

    'TimesheetSummary
    APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

End Sub

End Class
End Namespace
