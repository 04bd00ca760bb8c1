' Names the columns of client-list rows; each member's value is its own name, and all members are
' Public variables that any code can reassign.
Namespace Silos.Client_List
Public Module Fields
    Public APPLICATIONCODE As String = "APPLICATIONCODE"
    Public BUSINESSCODE As String = "BUSINESSCODE"
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CLIENTNOTES As String = "CLIENTNOTES"
    Public CLIENTREFERENCENUMBER As String = "CLIENTREFERENCENUMBER"
    Public ISREPEATCUSTOMER As String = "ISREPEATCUSTOMER"
    ''' <summary>
    ''' CacheItem.ApplyLinq reads MAINREGIONID and RELATIONSHIPCONTACTUID to filter cached rows, so
    ''' changing either value changes that filter.
    ''' </summary>
    Public MAINREGIONID As String = "MAINREGIONID"
    Public MAINREGIONNAME As String = "MAINREGIONNAME"
    Public MATERIALCODE As String = "MATERIALCODE"
    Public NATUREOFBUSINESS As String = "NATUREOFBUSINESS"
    Public NUMBEROFEMPLOYEES As String = "NUMBEROFEMPLOYEES"
    Public RELATIONSHIPCONTACTUID As String = "RELATIONSHIPCONTACTUID"
    Public VATNUMBER As String = "VATNUMBER"
    Public RELATIONSHIPCONTACTUSERDISPLAYNAME As String = "RELATIONSHIPCONTACTUSERDISPLAYNAME"
End Module
End Namespace
