' Column name used for the local date-time result.
Namespace Silos.LocalDateTime
  Public Module Fields
      Public LOCALDATETIME As String = "LOCALDATETIME"
  End Module

End Namespace
