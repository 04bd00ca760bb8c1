' Both shared methods empty the whole JobOperator cache list reached through APSV.DataLayer, so
' the next Get after any save or delete requeries.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.JobOperator

Public Class CacheExpiry
#Region "Expire SAVE related cache"
Public Shared Sub ExpireSaveRelatedCache()
    APSV.DataLayer.JobOperator.CacheItemList.Clear()
End Sub
#End Region

#Region "Expire DELETE related cache"
Public Shared Sub ExpireDeleteRelatedCache()
    APSV.DataLayer.JobOperator.CacheItemList.Clear()
End Sub
#End Region

End Class

End Namespace
