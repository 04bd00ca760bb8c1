' Column names CLIENTID and CLIENTNAME for simple client list rows.
Namespace Silos.Client_SimpleList

 Public Module Fields
  Public CLIENTID As String = "CLIENTID"
  Public CLIENTNAME As String = "CLIENTNAME"
 End Module

End Namespace
