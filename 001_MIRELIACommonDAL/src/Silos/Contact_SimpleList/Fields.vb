Namespace Silos.Contact_SimpleList
''' <summary>
''' Upper-case column names of the result set.
''' </summary>
Public Module Fields
    Public CONTACTID As String = "CONTACTID"
    Public CONTACTSHORTNAME As String = "CONTACTSHORTNAME"
End Module
End Namespace
