' Column names used to read OrderType rows from the cached data table.
Namespace Silos.OrderType
Public Module Fields
    Public ISNONMACHINE As String = "ISNONMACHINE"
    Public ORDERTYPEID As String = "ORDERTYPEID"
    Public ORDERTYPENAME As String = "ORDERTYPENAME"
End Module
End Namespace
