' Supplies column-name strings for client data rows, so code that reads a DataRow can name a field
' through a module member instead of a literal. Each member's value is exactly its own name; for
' example, MAINTOWN holds "MAINTOWN".
Namespace Silos.Client
    ''' <summary>
    ''' The members are Public variables, not constants. Any code can reassign one at run time, and
    ''' every later reader of the module then sees the new name.
    ''' </summary>
    Public Module Fields
        Public APPLICATIONCODE As String = "APPLICATIONCODE"
        Public BUSINESSCODE As String = "BUSINESSCODE"
        Public CLIENTID As String = "CLIENTID"
        Public CLIENTNAME As String = "CLIENTNAME"
        Public CLIENTNOTES As String = "CLIENTNOTES"
        Public CLIENTREFERENCENUMBER As String = "CLIENTREFERENCENUMBER"
        Public CONTACTCOUNT As String = "CONTACTCOUNT"
        Public CONTACTLOGCOUNT As String = "CONTACTLOGCOUNT"
        Public INVOICEADDRESS1 As String = "INVOICEADDRESS1"
        Public INVOICEADDRESS2 As String = "INVOICEADDRESS2"
        Public INVOICEADDRESS3 As String = "INVOICEADDRESS3"
        Public INVOICEADDRESSID As String = "INVOICEADDRESSID"
        Public INVOICECOUNTY As String = "INVOICECOUNTY"
        Public INVOICEPOSTCODE As String = "INVOICEPOSTCODE"
        Public INVOICEREGIONNAME As String = "INVOICEREGIONNAME"
        Public INVOICETOWN As String = "INVOICETOWN"
        Public ISREPEATCUSTOMER As String = "ISREPEATCUSTOMER"
        ''' <summary>
        ''' ISREPEATCUSTOMERTEXT names a separate column from ISREPEATCUSTOMER, and nothing here
        ''' links the two.
        ''' </summary>
        Public ISREPEATCUSTOMERTEXT As String = "ISREPEATCUSTOMERTEXT"
        Public MAINADDRESS1 As String = "MAINADDRESS1"
        Public MAINADDRESS2 As String = "MAINADDRESS2"
        Public MAINADDRESS3 As String = "MAINADDRESS3"
        Public MAINADDRESSID As String = "MAINADDRESSID"
        Public MAINCOUNTY As String = "MAINCOUNTY"
        Public MAINFULLADDRESS As String = "MAINFULLADDRESS"
        Public MAINPOSTCODE As String = "MAINPOSTCODE"
        Public MAINREGIONID As String = "MAINREGIONID"
        Public MAINREGIONNAME As String = "MAINREGIONNAME"
        Public MAINTOWN As String = "MAINTOWN"
        Public MATERIALCODE As String = "MATERIALCODE"
        Public NATUREOFBUSINESS As String = "NATUREOFBUSINESS"
        Public NUMBEROFEMPLOYEES As String = "NUMBEROFEMPLOYEES"
        Public RELATIONSHIPCONTACTUID As String = "RELATIONSHIPCONTACTUID"
        Public TELEPHONENUMBER As String = "TELEPHONENUMBER"
        Public VATNUMBER As String = "VATNUMBER"
        ''' <summary>
        ''' MAINFULLADDRESSANDREGION is a column name of its own, distinct from MAINFULLADDRESS;
        ''' nothing here builds one from the other.
        ''' </summary>
        Public MAINFULLADDRESSANDREGION As String = "MAINFULLADDRESSANDREGION"
    End Module
End Namespace
