' Keeps one shared cache item and checks it. A missing item fails, and an item whose cache no
' longer exists or whose expiry has been reached is cleared before failing.
Imports MIRELIA.Common.DAL.Framework

Namespace RemoteServer.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.RemoteServer.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
