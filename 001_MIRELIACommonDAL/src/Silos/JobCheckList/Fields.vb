' Upper-case field names for job checklist rows, held as shared strings.
Namespace Silos.JobCheckList
Public Module Fields

    Public CHECKLISTITEMNAME As String = "CHECKLISTITEMNAME"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISCHECKED As String = "ISCHECKED"
    Public JOBCHECKLISTID As String = "JOBCHECKLISTID"
    Public JOBID As String = "JOBID"

End Module
End Namespace
