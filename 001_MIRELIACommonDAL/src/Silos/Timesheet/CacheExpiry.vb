' Empties the in-memory cache lists of the Timesheet silo and of the issue, issue-action, job and
' machine-issue silos after a Timesheet write. Save and Delete in the Timesheet API call these
' subs from their Finally blocks. Because the Timesheet list is emptied too, the next Timesheet
' Get finds no match and reloads from the database.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Timesheet
Public Class CacheExpiry
  ''' <summary>
  ''' Clears the same fourteen lists as ExpireDeleteRelatedCache, so a list added to one sub must be
  ''' added to the other to keep the two in step.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    ' Is related to RelatedCaches.JSON 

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
    APSV.DataLayer.TimesheetList.CacheItemList.Clear()
    APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' Called after every delete attempt, successful or not. The order of clearing does not matter
  ''' because each list is emptied independently.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    ' Is related to RelatedCaches.JSON 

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
    APSV.DataLayer.TimesheetList.CacheItemList.Clear()
    APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
  End Sub
End Class
End Namespace
