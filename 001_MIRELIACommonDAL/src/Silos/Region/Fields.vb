' Column names of Region query results, used as keys to read DataRow fields.
Namespace Silos.Region
Public Module Fields
  'Columns
  Public ISACTIVE As String = "ISACTIVE"
  Public REGIONID As String = "REGIONID"
  Public REGIONNAME As String = "REGIONNAME"
End Module
End Namespace
