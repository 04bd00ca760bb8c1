' Column name constants for the rows of the sale type by sales order query.
Namespace Silos.SaleType_BySalesOrder
Public Module Fields
    Public SALESORDERID As String = "SALESORDERID"
    Public SALETYPEID As String = "SALETYPEID"
    Public SALETYPENAME As String = "SALETYPENAME"
End Module
End Namespace
