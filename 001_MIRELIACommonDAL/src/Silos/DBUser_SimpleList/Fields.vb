Namespace Silos.DBUser_SimpleList
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISENGINEER As String = "ISENGINEER"
    Public ISRELATIONSHIPCONTACT As String = "ISRELATIONSHIPCONTACT"
End Module
End Namespace
