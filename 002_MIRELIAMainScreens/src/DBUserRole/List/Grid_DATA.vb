Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers.APSV
Namespace DBUserRole.List
    Module Grid_DATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            'check to see if we have a cache item
            If CacheItem Is Nothing Then Return False

            'check to see if the cache exists, and that it hasn't expired
            If (Not DataLayer.DBUserRole.CacheExists(CacheItem.CacheItemID) Or DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0) Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module
End Namespace
