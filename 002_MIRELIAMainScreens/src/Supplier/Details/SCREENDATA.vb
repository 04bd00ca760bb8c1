Namespace Supplier.Details
Module SCREENDATA

  Public Property CacheItem As MIRELIA.Common.DAL.Framework.CacheItem

#Region " Core Methods "

  ''' <summary>
  ''' The supplier read by DataBinder.LoadScreenData; a stale or dropped item is cleared.
  ''' </summary>
  Public Function IsValid() As Boolean

    If (CacheItem Is Nothing) OrElse
        Not [Common].Helpers.APSV.DataLayer.Supplier.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then

      CacheItem = Nothing
      Return False

    End If

    Return True

  End Function

#End Region

End Module
End Namespace
