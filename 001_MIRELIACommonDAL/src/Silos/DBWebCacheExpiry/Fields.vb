' Defines one public module field, PROCID, holding the text "PROCID".
Namespace Silos.DBWebCacheExpiry
Public Module Fields

    Public PROCID As String = "PROCID"

End Module
End Namespace
