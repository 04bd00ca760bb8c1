' Column names for the Supplier_List result table, used when filtering rows.
Namespace Silos.Supplier_List
Public Module Fields
    Public MAINREGIONID As String = "MAINREGIONID"
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
    Public ISMAZAK As String = "ISMAZAK"
End Module
End Namespace
