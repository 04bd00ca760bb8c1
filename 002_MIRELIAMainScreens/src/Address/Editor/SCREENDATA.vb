Imports MIRELIA.Common.DAL.Framework

Namespace Address.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.Address.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Dropping the item makes later calls fail at the first check.
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
