' Holds the job grid's cache item and treats it as valid only while it is set, is present in the
' Job_List cache and is unexpired.
Imports MIRELIA.Common.DAL.Framework

Namespace Job.List
Friend Module Grid_DATA
	Public Property CacheItem As CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then
			Return False
		End If

		If Common.Helpers.APSV.DataLayer.Job_List.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
			CacheItem = Nothing
			Return False
		End If

		Return True
	End Function
End Module
End Namespace
