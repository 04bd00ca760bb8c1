' Keeps one shared grid cache item and reports whether it can still be reused, dropping it once
' its cache entry no longer exists or its expiry time has passed.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers.APSV

Namespace Supplier.Selector
Friend Module Grid_DATA

#Region "Properties"

    Public Property CacheItem As CacheItem

#End Region

#Region "Business Methods"

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If DataLayer.Supplier_Search.CacheExists(CacheItem.CacheItemID) = False _
           Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the item here makes every later call return False at the first check.
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

#End Region

End Module
End Namespace
