' Column names for Part_List result rows; ApplyLinq uses ORDERTYPEID and ISACTIVE to filter cached
' rows.
Namespace Silos.Part_List
''' <summary>
''' Shared constants for Part_List data cache fields
''' </summary>
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public MACHINERANGEID As String = "MACHINERANGEID"
    ''' <summary>
    ''' Read as a nullable Integer during filtering.
    ''' </summary>
    Public ORDERTYPEID As String = "ORDERTYPEID"
    Public ORDERTYPENAME As String = "ORDERTYPENAME"
    Public PARTCODE As String = "PARTCODE"
    Public PARTID As String = "PARTID"
    Public PARTNAME As String = "PARTNAME"
    Public SHORTPARTDETAILS As String = "SHORTPARTDETAILS"
    ''' <summary>
    ''' Read as a non-null Boolean when filtering on IsActive.
    ''' </summary>
    Public ISACTIVE As String = "ISACTIVE"
    Public SHORTPARTREMARKS As String = "SHORTPARTREMARKS"
End Module
End Namespace
