' Tracks one cached record for the sales order line grid. IsValid reports whether the grid list
' data layer still holds it and it has not expired, and clears it when stale so later calls fail
' at the null check.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace SalesOrder.Details

    Friend Module SalesOrderLineGrid_DATA
        Public Property CacheItem As CacheItem
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False
            If APSV.DataLayer.SalesOrderLine_GridList.CacheExists(CacheItem.CacheItemID) = False _
            OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function
    End Module
End Namespace
