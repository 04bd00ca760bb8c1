' Names the IssueAction_List result columns as strings. ApplyLinq reads ISNOTRELATEDTOISSUE,
' ISSUEID and JOBID from rows by these names, so they must match the stored procedure's column
' names.
Namespace Silos

	Namespace IssueAction_List
		<CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1020:AvoidNamespacesWithFewTypes")>
		Public Module Fields


			Public ACTIONDETAILS As String = "ACTIONDETAILS"
			Public ACTIONID As String = "ACTIONID"
			Public ADDEDDATETIME As String = "ADDEDDATETIME"
			Public ISNOTRELATEDTOISSUE As String = "ISNOTRELATEDTOISSUE"
			Public ISSUEID As String = "ISSUEID"
			Public ISSUESTATUSNAME As String = "ISSUESTATUSNAME"
			Public JOBID As String = "JOBID"
			Public SHORTACTIONDETAILS As String = "SHORTACTIONDETAILS"
			Public ADDEDBYUSERDISPLAYNAME As String = "ADDEDBYUSERDISPLAYNAME"

		End Module
	End Namespace

End Namespace
