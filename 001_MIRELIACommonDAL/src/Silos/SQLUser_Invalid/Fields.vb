Namespace Silos.SQLUser_Invalid
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public USERNAME As String = "USERNAME"
End Module
End Namespace
