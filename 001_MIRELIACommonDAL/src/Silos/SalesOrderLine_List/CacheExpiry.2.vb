Namespace Silos.SalesOrderLine_List

Public Class CacheExpiry

End Class

End Namespace
