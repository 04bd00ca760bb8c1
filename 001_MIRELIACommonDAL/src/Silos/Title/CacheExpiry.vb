Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Title
''' <summary>
''' Drops cached results that show titles so later reads go back to the database instead of
''' serving rows cached before the change.
''' </summary>
Public Class CacheExpiry
  Public Shared Sub ExpireSaveRelatedCache()
    'Expire all Cache related to Save
    APSV.DataLayer.Contact.CacheItemList.Clear()
    APSV.DataLayer.Title.CacheItemList.Clear()
  End Sub

  ''' <summary>
  ''' This clears the same set as ExpireSaveRelatedCache.
  ''' </summary>
  Public Shared Sub ExpireDeleteRelatedCache()
    'Expire all Cache related to Delete
    APSV.DataLayer.Contact.CacheItemList.Clear()
    APSV.DataLayer.Title.CacheItemList.Clear()
  End Sub
End Class
End Namespace
