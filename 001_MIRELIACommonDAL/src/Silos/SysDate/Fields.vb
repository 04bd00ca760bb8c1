' Defines the SYSDATE field name as a public, reassignable module variable.
Namespace Silos.SysDate
Public Module Fields
    Public SYSDATE As String = "SYSDATE"
End Module
End Namespace
