Namespace Silos.DBUser
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value equals its member name, so a lookup such as row(Fields.USERNAME) reads the
    ''' USERNAME column of the DataTable a DBUser read fills. A column renamed in the procedure's
    ''' result set must be renamed here too, or lookups by that name fail at run time.
    ''' </summary>
    Public DBUSERID As String = "DBUSERID"
    Public DISPLAYNAME As String = "DISPLAYNAME"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public HASTWOFACTOR As String = "HASTWOFACTOR"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISAUTOCOLLAPSEFILTERPANEL As String = "ISAUTOCOLLAPSEFILTERPANEL"
    Public ISENGINEER As String = "ISENGINEER"
    Public ISRELATIONSHIPCONTACT As String = "ISRELATIONSHIPCONTACT"
    Public ISSINGLESIGNON As String = "ISSINGLESIGNON"
    Public ISWEBUSER As String = "ISWEBUSER"
    Public OFFICEPHONE As String = "OFFICEPHONE"
    Public REGIONID As String = "REGIONID"
    Public TEMPORARYPASSWORD As String = "TEMPORARYPASSWORD"
    Public USERINITIALS As String = "USERINITIALS"
    Public USERNAME As String = "USERNAME"
    Public USERROLEID As String = "USERROLEID"
End Module
End Namespace
