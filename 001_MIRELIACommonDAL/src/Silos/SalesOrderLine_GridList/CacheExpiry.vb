' Declares an empty CacheExpiry class in the grid-list namespace.
Namespace Silos.SalesOrderLine_GridList

Public Class CacheExpiry

End Class

End Namespace
