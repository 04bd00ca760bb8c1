Imports MIRELIA.Common.DAL.Framework

Namespace ContactLog_Client.Editor
''' <summary>
''' Holds the loaded contact log row in CacheItem and, in each ComboBox_CACHEITEM, the cached list
''' behind that combo box; IsValid decides whether these caches can still be reused.
''' </summary>
Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property ContactIDComboBox_CACHEITEM As CacheItem
    Public Property ActionByUIDComboBox_CACHEITEM As CacheItem
    Public Property ActionPriorityIDComboBox_CACHEITEM As CacheItem
    Public Property CompletedByUIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns True only when all five caches are set, still exist in their data layer cache and
    ''' are not yet expired. The checks run in order and stop at the first failure. A stale item is
    ''' set to Nothing, so later calls fail at the Is Nothing test until it is loaded again. A
    ''' CacheItem of Nothing, as for an entry never loaded, makes the result False.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.ContactLog.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        If ContactIDComboBox_CACHEITEM Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.Contact.CacheExists(ContactIDComboBox_CACHEITEM.CacheItemID) = False Or ContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ContactIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If ActionByUIDComboBox_CACHEITEM Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(ActionByUIDComboBox_CACHEITEM.CacheItemID) = False Or ActionByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ActionByUIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If ActionPriorityIDComboBox_CACHEITEM Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.ActionPriority.CacheExists(ActionPriorityIDComboBox_CACHEITEM.CacheItemID) = False Or ActionPriorityIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            ActionPriorityIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If CompletedByUIDComboBox_CACHEITEM Is Nothing Then
            Return False
        ElseIf MIRELIA.Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(CompletedByUIDComboBox_CACHEITEM.CacheItemID) = False Or CompletedByUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            CompletedByUIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        ' Reached only after all five caches passed.
        Return True
    End Function

End Module
End Namespace
