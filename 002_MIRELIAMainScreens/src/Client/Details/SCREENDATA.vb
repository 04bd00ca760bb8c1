Namespace Client.Details
Module SCREENDATA

  Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem
  Public Property RelationshipContactUIDComboBox_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem

#Region " Core Methods "

  ''' <summary>
  ''' The client row and the relationship contact list must both still be cached and unexpired;
  ''' a stale item is cleared.
  ''' </summary>
  Public Function IsValid() As Boolean

    If (CacheItem Is Nothing) OrElse
        Not [Common].Helpers.APSV.DataLayer.Client.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then

      CacheItem = Nothing
      Return False

    End If

    If (RelationshipContactUIDComboBox_CACHEITEM Is Nothing) OrElse
        Not [Common].Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(RelationshipContactUIDComboBox_CACHEITEM.CacheItemID) OrElse
        RelationshipContactUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then

      RelationshipContactUIDComboBox_CACHEITEM = Nothing
      Return False

    End If

    Return True

  End Function

#End Region

End Module
End Namespace
