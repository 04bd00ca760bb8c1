' Empties the cached results of fourteen data-layer silos after a machine installation save,
' covering issues, actions, jobs, installation details, machine issues and timesheets.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.MachineInstallation
	Public Class CacheExpiry

		''' <summary>
		''' Shared, so Save calls it without an instance. Once MachineIssue's list is emptied, its
		''' next Get finds no match and queries the database again.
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
			APSV.DataLayer.MachineInstallationDetails.CacheItemList.Clear()
			APSV.DataLayer.MachineIssue.CacheItemList.Clear()
			APSV.DataLayer.Timesheet.CacheItemList.Clear()
			APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
		End Sub
	End Class
End Namespace
