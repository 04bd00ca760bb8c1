Namespace Silos.Contact
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each field holds its own name as its value. The fields are Public variables, not Const, so
    ''' reassigning one at run time changes every column lookup that reads it.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CONTACTID As String = "CONTACTID"
    Public CONTACTSHORTNAME As String = "CONTACTSHORTNAME"
    Public DEPARTMENT As String = "DEPARTMENT"
    Public EMAILADDRESS As String = "EMAILADDRESS"
    Public FAXNO As String = "FAXNO"
    Public FIRSTNAME As String = "FIRSTNAME"
    Public HOMEPHONE As String = "HOMEPHONE"
    Public ISACTIVE As String = "ISACTIVE"
    Public ISINSTALLATIONCONTACT As String = "ISINSTALLATIONCONTACT"
    Public ISINVOICECONTACT As String = "ISINVOICECONTACT"
    Public ISKEYCONTACT As String = "ISKEYCONTACT"
    Public ISSALESCONTACT As String = "ISSALESCONTACT"
    Public ISTECHNICALCONTACT As String = "ISTECHNICALCONTACT"
    ''' <summary>
    ''' DataTable column lookup by name falls back to a case-insensitive match, so these upper-case
    ''' spellings still find columns that come back in mixed case.
    ''' </summary>
    Public LASTNAME As String = "LASTNAME"
    Public MOBILEPHONE As String = "MOBILEPHONE"
    Public NOTES As String = "NOTES"
    Public OFFICEPHONE As String = "OFFICEPHONE"
    Public POSITION As String = "POSITION"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public TITLEID As String = "TITLEID"
End Module
End Namespace
