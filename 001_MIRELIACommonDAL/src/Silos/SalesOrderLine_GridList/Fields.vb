' Names the columns of the sales order line grid result set as public string variables, each
' holding its own upper-case name; because they are variables rather than constants, reassigning
' one changes every lookup that uses it.
Option Strict On
Namespace Silos.SalesOrderLine_GridList
Public Module Fields
    Public CUSTOMERLINEPRICE As String = "CUSTOMERLINEPRICE"
    Public CUSTOMERUNITPRICE As String = "CUSTOMERUNITPRICE"
    Public DELIVERYOPTIONNAME As String = "DELIVERYOPTIONNAME"
    Public MACHINEFULLNAME As String = "MACHINEFULLNAME"
    Public QUANTITY As String = "QUANTITY"
    Public SALESORDERID As String = "SALESORDERID"
    Public SALESORDERLINEID As String = "SALESORDERLINEID"
    Public SUPPLIERLINEPRICE As String = "SUPPLIERLINEPRICE"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public SUPPLIERUNITPRICE As String = "SUPPLIERUNITPRICE"
    Public PARTNAMEANDCODE As String = "PARTNAMEANDCODE"
End Module

End Namespace
