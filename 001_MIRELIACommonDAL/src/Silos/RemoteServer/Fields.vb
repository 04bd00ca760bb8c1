Namespace Silos.RemoteServer
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILSIGNATURE As String = "EMAILSIGNATURE"
    Public ISSECURE As String = "ISSECURE"
    Public LOGINPASSWORD As String = "LOGINPASSWORD"
    Public PORT As String = "PORT"
    Public SERVERNAME As String = "SERVERNAME"
    Public TESTEMAILADDRESS As String = "TESTEMAILADDRESS"
    Public USERNAME As String = "USERNAME"
End Module
End Namespace
