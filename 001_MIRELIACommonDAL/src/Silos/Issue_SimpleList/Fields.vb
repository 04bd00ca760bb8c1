' Column names of the procedure's result set, read by ApplyLinq when it filters rows by ISSUEID
' and MACHINEID.
Namespace Silos.Issue_SimpleList
Public Module Fields
	Public ACTIONPRIORITYID As String = "ACTIONPRIORITYID"
	Public ISSUEDETAILS As String = "ISSUEDETAILS"
	Public ISSUEFULLTITLE As String = "ISSUEFULLTITLE"
	Public ISSUEID As String = "ISSUEID"
	Public ISSUETITLE As String = "ISSUETITLE"
	Public MACHINEID As String = "MACHINEID"
	Public FILTERISSUESTATUSID As String = "FILTERISSUESTATUSID"
End Module
End Namespace
