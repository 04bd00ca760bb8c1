' Holds a shared cache handle for the issue action grid and checks that it is still usable before
' its data is reused.
Imports MIRELIA.Common.Helpers

Namespace Issue.Details

Friend Module IssueActionGrid_DATA
  Public Property CacheItem As Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    End If

    ' A missing cache entry or an expiry at or before now clears the handle, so later checks
    ' return False at once.
    If Not APSV.DataLayer.IssueAction_List.CacheExists(CacheItem.CacheItemID) OrElse
           CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    Return True

  End Function

End Module

End Namespace
