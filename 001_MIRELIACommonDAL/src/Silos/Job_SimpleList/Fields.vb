' Column names of the job list result; ApplyLinq reads CLIENTID, ISNOTCLOSED and MACHINEID through
' them.
Namespace Silos.Job_SimpleList
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public FULLJOBNUMBER As String = "FULLJOBNUMBER"
        Public ISNOTCLOSED As String = "ISNOTCLOSED"
        Public JOBID As String = "JOBID"
        Public MACHINEID As String = "MACHINEID"
    End Module

End Namespace
