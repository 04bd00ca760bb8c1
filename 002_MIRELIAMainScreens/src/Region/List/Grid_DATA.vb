' Keeps one shared cache item and reports whether it is usable. If its cache is gone, or its
' expiry time is not in the future, the item is cleared and False is returned.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Region.List
	Module Grid_DATA
		Public Property CacheItem As CacheItem

		Public Function IsValid() As Boolean
			Dim ret As Boolean = CacheItem IsNot Nothing
			If Not ret Then Return False

			ret = (APSV.DataLayer.Region.CacheExists(CacheItem.CacheItemID)) AndAlso (CacheItem.ExpiryDateTime > DateTime.Now)
			If Not ret Then
				CacheItem = Nothing
				Return False
			End If

			Return True
		End Function

	End Module
End Namespace
