Namespace Silos.DeliveryOption
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public DELIVERYOPTIONID As String = "DELIVERYOPTIONID"
    Public DELIVERYOPTIONNAME As String = "DELIVERYOPTIONNAME"
    Public DELIVERYOPTIONSHORTNAME As String = "DELIVERYOPTIONSHORTNAME"
    Public ISACTIVE As String = "ISACTIVE"
End Module
End Namespace
