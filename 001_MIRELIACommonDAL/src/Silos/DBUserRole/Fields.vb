Namespace Silos.DBUserRole
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public ISWEBUSER As String = "ISWEBUSER"
    Public SQLROLENAME As String = "SQLROLENAME"
    Public USERROLEID As String = "USERROLEID"
    Public USERROLENAME As String = "USERROLENAME"
End Module
End Namespace
