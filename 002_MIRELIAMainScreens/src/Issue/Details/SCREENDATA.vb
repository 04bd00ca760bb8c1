' Keeps the issue details screen's cache handle and an optional combo box cache handle, and
' reports whether both are still current before cached data is reused.
Imports MIRELIA.Common.Helpers

Namespace Issue.Details

Friend Module SCREENDATA
  Public Property CacheItem As Common.DAL.Framework.CacheItem
  Public Property ActionPriorityIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    End If

    ' A stale main handle is cleared and fails the check before the combo handle is examined.
    If Not APSV.DataLayer.Issue.CacheExists(CacheItem.CacheItemID) OrElse
           CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    ' An absent combo handle is allowed; a stale one is cleared and fails the whole check even
    ' when the main handle is valid.
    If Not ActionPriorityIDComboBox_CACHEITEM Is Nothing Then
      If Not APSV.DataLayer.ActionPriority.CacheExists(ActionPriorityIDComboBox_CACHEITEM.CacheItemID) OrElse
         ActionPriorityIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ActionPriorityIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True

  End Function

End Module

End Namespace
