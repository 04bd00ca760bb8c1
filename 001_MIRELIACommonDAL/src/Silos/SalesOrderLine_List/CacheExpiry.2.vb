Namespace Silos.SalesOrderLine_List

Partial Public Class CacheExpiry

End Class

End Namespace
