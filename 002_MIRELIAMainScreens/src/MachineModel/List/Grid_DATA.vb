' Checks whether the grid's cached machine-model data, and any cached machine-range data, can
' still be reused, and clears a stale entry's property.
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Framework

Namespace MachineModel.List
Friend Module Grid_DATA

    Public Property CacheItem As CacheItem

    Public Property MachineRangeID_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean

        If (CacheItem Is Nothing) Then Return False

        ' An entry is stale when the data layer no longer holds its ID or its expiry time is not
        ' after now.
        If (Not Helpers.APSV.DataLayer.MachineModel.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then

            CacheItem = Nothing
            Return False

        End If

        ' Unlike CacheItem, a missing range cache passes.
        If (MachineRangeID_CACHEITEM IsNot Nothing) Then
            If (Not Helpers.APSV.DataLayer.MachineRange.CacheExists(MachineRangeID_CACHEITEM.CacheItemID) Or Date.Compare(MachineRangeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then

                MachineRangeID_CACHEITEM = Nothing
                Return False

            End If
        End If
        Return True

    End Function

End Module
End Namespace
