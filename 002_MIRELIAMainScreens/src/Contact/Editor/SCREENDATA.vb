Imports MIRELIA.Common.DAL.Framework

Namespace Contact.Editor
''' <summary>
''' Because this is a module, these two cache items are shared by every contact editor open at the
''' same time.
''' </summary>
Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property TitleIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns True only when both items are present, still known to their cache and unexpired; an
    ''' expiry equal to Date.Now counts as stale, and a stale item is set to Nothing.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.Contact.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        If TitleIDComboBox_CACHEITEM Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.Title.CacheExists(TitleIDComboBox_CACHEITEM.CacheItemID) = False Or TitleIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            TitleIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
