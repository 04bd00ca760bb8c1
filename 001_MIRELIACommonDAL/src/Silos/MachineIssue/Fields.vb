' Column-name strings for machine issue rows as returned by usp_GetMachineIssue. Each value equals
' its upper-case field name, and the fields are assignable public variables, not constants.
Namespace Silos.MachineIssue
	Public Module Fields
		Public ACTIONID As String = "ACTIONID"
		Public ACTIONPRIORITYNAME As String = "ACTIONPRIORITYNAME"
		Public HASACTION As String = "HASACTION"
		Public HASNOACTION As String = "HASNOACTION"
		Public ISSUEID As String = "ISSUEID"
		Public ISSUENUMBER As String = "ISSUENUMBER"
		Public ISSUESTATUSNAME As String = "ISSUESTATUSNAME"
		Public JOBID As String = "JOBID"
		Public MACHINEID As String = "MACHINEID"
		Public SHORTACTIONDETAILS As String = "SHORTACTIONDETAILS"
		Public SHORTISSUETITLE As String = "SHORTISSUETITLE"
		Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
	End Module
End Namespace
