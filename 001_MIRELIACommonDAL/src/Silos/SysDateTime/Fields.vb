Namespace Silos.SysDateTime
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public SYSDATETIME As String = "SYSDATETIME"
End Module
End Namespace
