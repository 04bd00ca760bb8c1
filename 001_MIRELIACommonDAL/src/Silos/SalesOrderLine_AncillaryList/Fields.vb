' Column names of the procedure's result set, held as module-level strings. ApplyLinq reads the
' CLIENTID, MACHINEID and MACHINERANGEID columns through them. They are public fields rather than
' constants.
Option Explicit On
Option Strict On

Namespace Silos.SalesOrderLine_AncillaryList
Public Module Fields
    Public CLIENTID As String = "CLIENTID"
    Public CLIENTNAME As String = "CLIENTNAME"
    Public CUSTOMERUNITPRICE As String = "CUSTOMERUNITPRICE"
    Public DELIVERYOPTIONNAME As String = "DELIVERYOPTIONNAME"
    Public MACHINEID As String = "MACHINEID"
    Public MACHINEMODELNAME As String = "MACHINEMODELNAME"
    Public MACHINERANGEID As String = "MACHINERANGEID"
    Public ORDERDATETIME As String = "ORDERDATETIME"
    Public ORDERNO As String = "ORDERNO"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SERIALNUMBER As String = "SERIALNUMBER"
    Public SUPPLIERUNITPRICE As String = "SUPPLIERUNITPRICE"
    Public PARTCODE As String = "PARTCODE"
    Public PARTNAME As String = "PARTNAME"
End Module
End Namespace
