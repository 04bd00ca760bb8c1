' Keeps the one cached item behind the ancillary list grid. IsValid returns False and drops the
' item when it is Nothing, missing from the data layer cache, or past its expiry.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace AncillaryEquipment.List

  Module Grid_DATA
    Public Property CacheItem As CacheItem
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False

      If Not APSV.DataLayer.SalesOrderLine_AncillaryList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If

      Return True
    End Function
  End Module

End Namespace
