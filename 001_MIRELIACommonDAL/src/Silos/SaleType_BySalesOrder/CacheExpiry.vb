' Declares an empty CacheExpiry class for the SaleType_BySalesOrder silo.
Namespace Silos.SaleType_BySalesOrder
Public Class CacheExpiry

End Class
End Namespace
