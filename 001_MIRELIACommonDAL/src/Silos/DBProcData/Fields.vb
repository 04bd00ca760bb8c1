Namespace Silos.DBProcData
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public CACHEEXPIRYMINS As String = "CACHEEXPIRYMINS"
    Public MAXROWS As String = "MAXROWS"
    Public PROCID As String = "PROCID"
    Public QUERYTIMEOUT As String = "QUERYTIMEOUT"
End Module
End Namespace
