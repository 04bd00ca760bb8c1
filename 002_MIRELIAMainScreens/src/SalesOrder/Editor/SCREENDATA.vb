' Holds module-wide cache handles for the sales order editor and decides whether they can still be
' used. IsValid requires the main sales order cache but treats the order type combo cache as
' optional. Any entry the data layer no longer has, or whose expiry has passed, is cleared, so a
' False result leaves callers to reload.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Objects
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Framework.Attributes
Imports MIRELIA.Common.DAL.Framework.BaseClasses
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Interfaces.Data

Namespace SalesOrder.Editor
Friend Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Property OrderTypeIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' An entry is stale if the data layer no longer has it or if ExpiryDateTime is at or
        ' before now; an expiry of 10:00 checked at exactly 10:00 already fails.
        If APSV.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' A missing combo cache passes, and only one that is present but stale returns False.
        If OrderTypeIDComboBox_CACHEITEM IsNot Nothing Then
            If APSV.DataLayer.OrderType.CacheExists(OrderTypeIDComboBox_CACHEITEM.CacheItemID) = False OrElse OrderTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                OrderTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
