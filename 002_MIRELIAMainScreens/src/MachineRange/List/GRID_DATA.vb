Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers.APSV

Namespace MachineRange.List
Module Grid_DATA

#Region "Member Variables"

    Property CacheItem As CacheItem

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' With no item, this returns False without calling the data layer. An item whose expiry equals
    ''' now counts as expired.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' Check if the cache data or item has expired, and if it has, force a refresh
        If Not DataLayer.MachineRange.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' After this, calls stop at the first check until a new item is assigned.
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

#End Region

End Module
End Namespace
