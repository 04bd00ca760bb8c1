' Holds the shared cache reference for the issue list grid. IsValid fails when the reference is
' missing, no longer in the data layer's cache, or expired.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Controls
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Main.Screens.Issue.List

Namespace Issue.List
Friend Module Grid_DATA

  Private _CacheItem As CacheItem
  Public Property CacheItem() As CacheItem
    Get
      Return _CacheItem
    End Get
    Set(value As CacheItem)
      _CacheItem = value
    End Set
  End Property

  Public Function IsValid() As Boolean

    If (CacheItem Is Nothing) Then Return False

    If ((Not APSV.DataLayer.Issue_List.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= DateTime.Now)) Then
      ' Clearing it makes the next call fail quickly on the Nothing check.
      CacheItem = Nothing
      Return False
    End If

    Return True

  End Function


End Module
End Namespace
