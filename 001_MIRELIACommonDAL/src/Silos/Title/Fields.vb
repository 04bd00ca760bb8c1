' Column names of the title result set; ApplyLinq filters on ISACTIVE.
Namespace Silos.Title
Public Module Fields
  'Columns
  Public ISACTIVE As String = "ISACTIVE"
  Public TITLEID As String = "TITLEID"
  Public TITLENAME As String = "TITLENAME"
End Module
End Namespace
