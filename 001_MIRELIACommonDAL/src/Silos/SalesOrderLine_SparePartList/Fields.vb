Namespace Silos.SalesOrderLine_SparePartList
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' CLIENTID, MACHINEID and MACHINERANGEID are read by CacheItem.ApplyLinq through row.Field(Of
    ''' Integer?). These are public variables rather than constants, so reassigning one changes
    ''' every later lookup, and each value must match the result-set column name exactly.
    ''' </summary>
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CUSTOMERUNITPRICE As String = "CUSTOMERUNITPRICE"
    Public DELIVERYOPTIONNAME As String = "DELIVERYOPTIONNAME"
    Public MACHINEID As String = "MACHINEID"
    Public MACHINEMODELNAME As String = "MACHINEMODELNAME"
    Public MACHINERANGEID As String = "MACHINERANGEID"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public ORDERNO As String = "ORDERNO"
    Public PARTCODE As String = "PARTCODE"
    Public PARTNAME As String = "PARTNAME"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SERIALNUMBER As String = "SERIALNUMBER"
    Public SUPPLIERUNITPRICE As String = "SUPPLIERUNITPRICE"
End Module
End Namespace
