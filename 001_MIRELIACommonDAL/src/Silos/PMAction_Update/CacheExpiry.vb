Imports MIRELIA.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.PMAction_Update

  ''' <summary>
  ''' Clears caches that may hold data changed by a PM action save.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Empties each listed cache entirely, not only entries for the affected job, so the next Get
    ''' of any of them reloads from the database. A cache not listed here keeps serving its old data
    ''' until it expires.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      '----------------------------------------------------------------------------
      'If <processRoot>_Update processes data, needs to be reflected in possible
      'cache items in stand-alone or ancestor hierarchy objects
      'HOWEVER: For certain table Write operations child objects require updating,
      'then purge the dependent child object cache items, but not the parents 
      '(e.g. child Job update results in stand-alone Job being updated but the parent
      'Jobs ... no need for parent Job cache to be emptied: it remains valid!)
      '----------------------------------------------------------------------------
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
      APSV.DataLayer.JobPMService_Details.CacheItemList.Clear()
      APSV.DataLayer.MachineIssue.CacheItemList.Clear()

      APSV.DataLayer.Timesheet.CacheItemList.Clear()
      APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

    End Sub

  End Class
End Namespace
