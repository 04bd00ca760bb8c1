' An empty class: it declares no members and holds no state.
Namespace Silos.LocalDateTime
  Public Class CacheExpiry

  End Class

End Namespace
