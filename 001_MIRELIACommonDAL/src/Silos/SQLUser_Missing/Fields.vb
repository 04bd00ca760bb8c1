Namespace Silos.SQLUser_Missing
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public USERNAME As String = "USERNAME"
End Module
End Namespace
