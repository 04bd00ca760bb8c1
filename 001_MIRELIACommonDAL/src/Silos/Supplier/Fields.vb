' Public string fields holding supplier field names, each set to its own name in uppercase. They
' cover contact counts, invoice and main address parts, and supplier details. They are writable
' module variables rather than constants, so any code can reassign one, and every later reader of
' the module then sees the new text.
Namespace Silos.Supplier

    Public Module Fields

        Public CONTACTCOUNT As String = "CONTACTCOUNT"
        Public CONTACTLOGCOUNT As String = "CONTACTLOGCOUNT"
        Public INVOICEADDRESS1 As String = "INVOICEADDRESS1"
        Public INVOICEADDRESS2 As String = "INVOICEADDRESS2"
        Public INVOICEADDRESS3 As String = "INVOICEADDRESS3"
        ''' <summary>
        ''' Each address has an ID field as well as its text parts; the invoice and main groups use
        ''' the same suffixes.
        ''' </summary>
        Public INVOICEADDRESSID As String = "INVOICEADDRESSID"
        Public INVOICECOUNTY As String = "INVOICECOUNTY"
        Public INVOICEPOSTCODE As String = "INVOICEPOSTCODE"
        Public INVOICEREGIONNAME As String = "INVOICEREGIONNAME"
        Public INVOICETOWN As String = "INVOICETOWN"
        Public MAINADDRESS1 As String = "MAINADDRESS1"
        Public MAINADDRESS2 As String = "MAINADDRESS2"
        Public MAINADDRESS3 As String = "MAINADDRESS3"
        Public MAINADDRESSID As String = "MAINADDRESSID"
        Public MAINCOUNTY As String = "MAINCOUNTY"
        Public MAINPOSTCODE As String = "MAINPOSTCODE"
        Public MAINREGIONNAME As String = "MAINREGIONNAME"
        Public MAINTOWN As String = "MAINTOWN"
        ''' <summary>
        ''' This value is all uppercase, unlike the "SupplierID" parameter name that CacheItem
        ''' builds.
        ''' </summary>
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERNAME As String = "SUPPLIERNAME"
        Public SUPPLIERNOTES As String = "SUPPLIERNOTES"
        Public SUPPLIERREFERENCENUMBER As String = "SUPPLIERREFERENCENUMBER"
        Public TELEPHONENUMBER As String = "TELEPHONENUMBER"
        Public VATNUMBER As String = "VATNUMBER"

    End Module

End Namespace
