Namespace Silos.SQLRole_Invalid
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public SQLROLENAME As String = "SQLROLENAME"
End Module
End Namespace
