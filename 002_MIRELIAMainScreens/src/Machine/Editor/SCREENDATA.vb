' Keeps one module-wide cache item and reports whether it is still usable.
Imports MIRELIA.Common.DAL.Framework

Namespace Machine.Editor
    Module SCREENDATA
        Public Property CacheItem As CacheItem

        Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not MIRELIA.Common.Helpers.APSV.DataLayer.Machine.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                ' A stale item is cleared, so later calls fail at the Nothing check without
                ' querying the data layer.
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
End Namespace
