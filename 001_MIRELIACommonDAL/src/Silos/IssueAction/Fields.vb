' Names the result columns of an IssueAction query as strings, so every row lookup uses one
' spelling. These are public fields, not constants, so any code can reassign them at run time.
Namespace Silos

	Namespace IssueAction
		<CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1020:AvoidNamespacesWithFewTypes")>
		Public Module Fields


			Public ACTIONDETAILS As String = "ACTIONDETAILS"
			Public ACTIONID As String = "ACTIONID"
			Public ACTIONPRIORITYID As String = "ACTIONPRIORITYID"
			Public ADDEDBYUID As String = "ADDEDBYUID"
			Public CLIENTID As String = "CLIENTID"
			Public ISSUEDETAILS As String = "ISSUEDETAILS"
			Public ISSUEID As String = "ISSUEID"
			Public ISSUETITLE As String = "ISSUETITLE"
			Public JOBID As String = "JOBID"
			Public MACHINEID As String = "MACHINEID"
			Public SUBTITLETEXT As String = "SUBTITLETEXT"

		End Module
	End Namespace

End Namespace
