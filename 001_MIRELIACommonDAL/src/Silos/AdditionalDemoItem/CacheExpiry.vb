' Both routines empty the AdditionalDemoItem cache list held by APSV.DataLayer, so a save or
' delete discards cached results for every JobID.
Imports MIRELIA.Common.DAL.Framework.CacheItem
Imports MIRELIA.Common.DAL.Helpers.Extensions
Imports MIRELIA.Common.Helpers

Namespace Silos.AdditionalDemoItem


Public Class CacheExpiry
  Public Shared Sub ExpireSaveRelatedCache()
    APSV.DataLayer.AdditionalDemoItem.CacheItemList.Clear
  End Sub

  Public Shared Sub ExpireDeleteRelatedCache()
    APSV.DataLayer.AdditionalDemoItem.CacheItemList.Clear
  End Sub

End Class

End Namespace
