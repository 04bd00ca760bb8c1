Namespace Silos.DBUser_IsAllPasswordResetEmailPending
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public COMPOSITEUSERNAME As String = "COMPOSITEUSERNAME"
    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public TEMPORARYPASSWORD As String = "TEMPORARYPASSWORD"
End Module
End Namespace
