Namespace Supplier.Details
Module ContactLogGrid_DATA

  Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem

#Region " Core Methods "

  ''' <summary>
  ''' The supplier's contact log shown on the Contact Log tab; a stale or dropped item is cleared.
  ''' </summary>
  Public Function IsValid() As Boolean

    If (CacheItem Is Nothing) OrElse
        Not [Common].Helpers.APSV.DataLayer.ContactLog.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then

      CacheItem = Nothing
      Return False

    End If

    Return True

  End Function

#End Region

End Module
End Namespace
