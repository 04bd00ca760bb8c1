Namespace Silos.DBUser_SQLServerList
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public DBUSERID As String = "DBUSERID"
    Public ISALLPASSWORDRESETEMAILPENDING As String = "ISALLPASSWORDRESETEMAILPENDING"
    Public USERNAME As String = "USERNAME"
End Module
End Namespace
