Imports MIRELIA.Common.DAL.Framework
Namespace DBUser.Editor
Module SCREENDATA
    ''' <summary>
    ''' Cache item for the loaded user record; IsValid requires it and both combo items to be set
    ''' before any cache lookup is made.
    ''' </summary>
    Public Property CacheItem As CacheItem
    Public Property RegionIDComboBox_CACHEITEM As CacheItem
    Public Property UserRoleIDComboBox_CACHEITEM As CacheItem
    ''' <summary>
    ''' The user record and both combo lists must still be cached and unexpired.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing OrElse RegionIDComboBox_CACHEITEM Is Nothing OrElse UserRoleIDComboBox_CACHEITEM Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.DBUser.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now OrElse
               MIRELIA.Common.Helpers.APSV.DataLayer.Region.CacheExists(RegionIDComboBox_CACHEITEM.CacheItemID) = False Or RegionIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now OrElse
               MIRELIA.Common.Helpers.APSV.DataLayer.DBUserRole.CacheExists(UserRoleIDComboBox_CACHEITEM.CacheItemID) = False Or UserRoleIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ' Only the user record's item is cleared here; the two combo items keep their
            ' references, so a later call checks them again against the cache and their expiry
            ' times. An expiry equal to the current time already counts as expired.
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
End Module
End Namespace
