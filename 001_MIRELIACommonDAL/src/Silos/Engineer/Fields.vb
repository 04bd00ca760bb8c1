Namespace Silos.Engineer
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public ENGINEERUID As String = "ENGINEERUID"
    Public ENGINEERUSERDISPLAYNAME As String = "ENGINEERUSERDISPLAYNAME"
End Module
End Namespace
