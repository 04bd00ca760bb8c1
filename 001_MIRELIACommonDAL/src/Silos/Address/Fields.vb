' Column-name constants for the Address silo; each value is spelled the same as its upper-case
' member name.
Namespace Silos.Address
Public Module Fields
    Public ADDRESS1 As String = "ADDRESS1"
    Public ADDRESS2 As String = "ADDRESS2"
    Public ADDRESS3 As String = "ADDRESS3"
    Public ADDRESSID As String = "ADDRESSID"
    Public COUNTRY As String = "COUNTRY"
    Public COUNTY As String = "COUNTY"
    Public POSTCODE As String = "POSTCODE"
    Public POSTCODEURL As String = "POSTCODEURL"
    Public TOWN As String = "TOWN"
End Module
End Namespace
