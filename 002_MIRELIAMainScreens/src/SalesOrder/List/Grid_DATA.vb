' Holds the cache entry for the sales order list grid, and IsValid clears and rejects it once it
' leaves the cache or reaches its expiry time.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace SalesOrder.List
Module Grid_DATA

	Property CacheItem As CacheItem = Nothing

	Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False
		If (Not APSV.DataLayer.[SalesOrder_List].CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now) Then
			CacheItem = Nothing
			Return False
		End If
		Return True
	End Function

End Module
End Namespace
