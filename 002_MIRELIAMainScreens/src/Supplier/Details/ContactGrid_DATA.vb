Namespace Supplier.Details
Module ContactGrid_DATA

  Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem

#Region " Core Methods "

  ''' <summary>
  ''' The supplier's contacts shown on the Contacts tab; a stale or dropped item is cleared.
  ''' </summary>
  Public Function IsValid() As Boolean

    If (CacheItem Is Nothing) OrElse
        Not [Common].Helpers.APSV.DataLayer.Contact.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then

      CacheItem = Nothing
      Return False

    End If

    Return True

  End Function

#End Region

End Module
End Namespace
