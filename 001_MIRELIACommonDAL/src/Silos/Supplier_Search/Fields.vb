Namespace Silos.Supplier_Search
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public SUPPLIERID As String = "SUPPLIERID"
    Public SUPPLIERNAME As String = "SUPPLIERNAME"
End Module
End Namespace
