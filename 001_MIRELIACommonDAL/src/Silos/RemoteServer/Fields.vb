Namespace Silos.RemoteServer
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value is its member's own name as text, one per column of the result set. They are
    ''' Public fields rather than Const, so any code can reassign them at run time.
    ''' </summary>
    Public ADMINNAME As String = "ADMINNAME"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILSIGNATURE As String = "EMAILSIGNATURE"
    Public ISSECURE As String = "ISSECURE"
    Public LOGINPASSWORD As String = "LOGINPASSWORD"
    Public PORT As String = "PORT"
    Public REMOTESERVERID As String = "REMOTESERVERID"
    Public REMOTESERVERTYPEID As String = "REMOTESERVERTYPEID"
    Public REMOTESERVERTYPENAME As String = "REMOTESERVERTYPENAME"
    Public ROOTFOLDER As String = "ROOTFOLDER"
    Public SERVERNAME As String = "SERVERNAME"
    Public TESTEMAILADDRESS As String = "TESTEMAILADDRESS"
    Public UNCFOLDER As String = "UNCFOLDER"
    Public USERNAME As String = "USERNAME"
End Module
End Namespace
