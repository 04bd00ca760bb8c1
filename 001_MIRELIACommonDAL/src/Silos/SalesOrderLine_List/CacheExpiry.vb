Namespace Silos.SalesOrderLine_List

    Partial Class CacheExpiry
    End Class

End Namespace
