Imports MIRELIA.Common.DAL.Framework
Namespace DBUserRoleSecurity.Editor
''' <summary>
''' Holds the editor's two cached results between calls. IsValid is False when either result is
''' missing. It also drops CacheItem and returns False once that item no longer exists in the data
''' layer or has expired.
''' </summary>
Module SCREENDATA
    Public Property CacheItem As CacheItem
    Public Property PermissionTypeIDComboBox_CACHEITEM As CacheItem
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing OrElse PermissionTypeIDComboBox_CACHEITEM Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.DBUserRoleSecurity.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
End Module
End Namespace
