Namespace Silos.EventStatus
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public EVENTSTATUSID As String = "EVENTSTATUSID"
    Public EVENTSTATUSNAME As String = "EVENTSTATUSNAME"
End Module
End Namespace
