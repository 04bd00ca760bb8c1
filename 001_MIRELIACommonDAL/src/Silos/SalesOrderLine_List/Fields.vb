' Names the columns of the sales order line list result set as public string variables holding
' their own upper-case names; ApplyLinq reads MACHINEID, ORDERTYPEID and SALESORDERID to filter
' rows, so reassigning one changes that lookup.
Option Strict On
Namespace Silos.SalesOrderLine_List
Public Module Fields
    Public CUSTOMERUNITPRICE As String = "CUSTOMERUNITPRICE"
    Public DELIVERYOPTIONNAME As String = "DELIVERYOPTIONNAME"
    Public MACHINEID As String = "MACHINEID"
    Public MACHINEMODELNAME As String = "MACHINEMODELNAME"
    Public ORDERNO As String = "ORDERNO"
    Public ORDERTYPEID As String = "ORDERTYPEID"
    Public QUANTITY As String = "QUANTITY"
    Public SALESORDERID As String = "SALESORDERID"
    Public SERIALNUMBER As String = "SERIALNUMBER"
    Public PARTCODE As String = "PARTCODE"
    Public PARTFULLNAME As String = "PARTFULLNAME"
    Public PARTNAME As String = "PARTNAME"
End Module

End Namespace
