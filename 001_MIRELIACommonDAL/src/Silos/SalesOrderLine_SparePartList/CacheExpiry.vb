' Declares an empty CacheExpiry class in the spare-part list silo namespace.
Namespace Silos.SalesOrderLine_SparePartList
Public Class CacheExpiry
End Class
End Namespace
