' Column names for reading job type ID and name from results.
Namespace Silos.JobType
Public Module Fields
    Public JOBTYPEID As String = "JOBTYPEID"
    Public JOBTYPENAME As String = "JOBTYPENAME"

End Module
End Namespace
