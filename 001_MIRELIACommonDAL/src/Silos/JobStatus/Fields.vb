' Column names for reading job status ID and name from results.
Namespace Silos.JobStatus
Public Module Fields
    Public JOBSTATUSID As String = "JOBSTATUSID"
    Public JOBSTATUSNAME As String = "JOBSTATUSNAME"

End Module
End Namespace
