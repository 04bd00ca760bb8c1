' Column names for client search rows; ApplyLinq filters on CLIENTID.
Namespace Silos.Client_Search

 Public Module Fields
  Public CLIENTID As String = "CLIENTID"
  Public CLIENTNAME As String = "CLIENTNAME"
 End Module

End Namespace
