' Holds the forced-logout result column names as public string values.
Namespace Silos.DBUser_ForcedLogOut
Public Module Fields

	Public DBUSERID As String = "DBUSERID"
	Public FORCEDLOGOUTDATETIME As String = "FORCEDLOGOUTDATETIME"
	Public ISDEPLOYMENTINPROGRESS As String = "ISDEPLOYMENTINPROGRESS"
	Public LOGOUTNOTES As String = "LOGOUTNOTES"
	
End Module
End Namespace
