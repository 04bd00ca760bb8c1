' Public strings naming the two IssueStatus fields, each equal to its own name.
Namespace Silos.IssueStatus
Public Module Fields
    Public ISSUESTATUSID As String = "ISSUESTATUSID"
    Public ISSUESTATUSNAME As String = "ISSUESTATUSNAME"
End Module
End Namespace
