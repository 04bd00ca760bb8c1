' Holds the action list cache item shared by the screen. IsValid drops it and returns False when
' it is missing, no longer cached, or at or past its expiry time.
Namespace Action.List
Module Grid_DATA

  Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem

#Region " Core Methods "

  Public Function IsValid() As Boolean

    If (CacheItem Is Nothing) OrElse
        Not [Common].Helpers.APSV.DataLayer.ContactLog_ActionList.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then

      CacheItem = Nothing
      Return False

    End If

    Return True

  End Function

#End Region

End Module
End Namespace
