Imports MIRELIA.Common.DAL.Framework

Namespace ContactLog_Supplier.Editor
''' <summary>
''' Module members are shared by the whole process, so every supplier contact log editor sees the
''' same cache items.
''' </summary>
Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property ContactIDComboBox_CACHEITEM As CacheItem
    Public Property ActionByUIDComboBox_CACHEITEM As CacheItem
    Public Property ActionPriorityIDComboBox_CACHEITEM As CacheItem
    Public Property CompletedByUIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns True only when CacheItem is set, its cache still exists and its expiry is later than
    ''' Date.Now. An expiry equal to now counts as stale. Or evaluates both sides, so CacheExists
    ''' runs even for an expired item.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.ContactLog.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing a stale item makes later calls return False without another CacheExists
            ' lookup.
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
