' Public string fields holding the result column names MACHINEMODELNAME, SALESORDERID and
' SERIALNO.
Namespace Silos.SalesOrderLine_Machine
Public Module Fields
    Public MACHINEMODELNAME As String = "MACHINEMODELNAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public SERIALNO As String = "SERIALNO"
End Module
End Namespace
