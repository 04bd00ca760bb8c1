' Clears the cached results of the Part and SalesOrderLine members of APSV.DataLayer, so a change
' made through Save or Delete is not hidden by stale entries.
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Part

    Public Class CacheExpiry

        ''' <summary>
        ''' Called from the Finally block in Save, so it empties these eight CacheItemList
        ''' collections whether or not the save succeeded.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.Part.CacheItemList.Clear()
            APSV.DataLayer.Part_List.CacheItemList.Clear()
            APSV.DataLayer.Part_Search.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Clears the same eight lists as ExpireSaveRelatedCache, in the same order, and runs after
        ''' every Delete attempt.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            APSV.DataLayer.Part.CacheItemList.Clear()
            APSV.DataLayer.Part_List.CacheItemList.Clear()
            APSV.DataLayer.Part_Search.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
