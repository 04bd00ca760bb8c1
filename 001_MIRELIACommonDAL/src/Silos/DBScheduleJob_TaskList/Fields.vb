Namespace Silos.DBScheduleJob_TaskList
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public JOBID As String = "JOBID"
    Public JOBNAME As String = "JOBNAME"
    Public SCHEDULEDATETIME As String = "SCHEDULEDATETIME"
    Public SCHEDULEID As String = "SCHEDULEID"
    Public SCHEDULENAME As String = "SCHEDULENAME"
    Public SCHEDULERID As String = "SCHEDULERID"
    Public SCHEDULERNAME As String = "SCHEDULERNAME"
End Module
End Namespace
