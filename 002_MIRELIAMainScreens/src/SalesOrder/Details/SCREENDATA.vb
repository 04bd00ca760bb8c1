' Holds the shared cache records for the sales order details screen and decides whether they can
' still be reused. IsValid checks the main record first, then each optional combo box record in a
' fixed order. For each one it asks the matching data layer whether the cache entry still exists,
' and it compares the entry's expiry with the current time. The first stale record it finds is set
' to Nothing and False is returned at once, so records after it are not checked on that call.
' Because these are module members, a reset made here is seen by every caller.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace SalesOrder.Details

    Friend Module SCREENDATA
        ''' <summary>
        ''' Main record; while it is Nothing, IsValid returns False whatever the combo box records
        ''' hold.
        ''' </summary>
        Public Property CacheItem As CacheItem
        Public Property RequestedByContactIDComboBox_CACHEITEM As CacheItem
        Public Property DefaultEngineerUIDComboBox_CACHEITEM As CacheItem
        Public Property DeliveryOptionIDComboBox_CACHEITEM As CacheItem
        Public Property MachineControlSystemIDComboBox_CACHEITEM As CacheItem
        Public Property MachineRangeIDComboBox_CACHEITEM As CacheItem
        Public Property MachineModelIDComboBox_CACHEITEM As CacheItem
        Public Property SaleTypeIDComboBox_CACHEITEM As CacheItem
        ''' <summary>
        ''' Returns True only when the main record is live and every combo box record that is set is
        ''' also live; a combo box record left as Nothing counts as acceptable, not stale.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False
            ' An expiry equal to Date.Now already counts as stale, because the test is <= rather
            ' than <.
            If APSV.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) = False _
            OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                ' Clearing the record makes every later IsValid call return False at the first
                ' check until a new record is assigned.
                CacheItem = Nothing
                Return False
            End If
            ' Each block below repeats this pattern against its own data layer; a new combo box
            ' record needs its own block here, or it will never be checked or cleared.
            If RequestedByContactIDComboBox_CACHEITEM IsNot Nothing Then
                If APSV.DataLayer.Contact_SimpleList.CacheExists(RequestedByContactIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse RequestedByContactIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    RequestedByContactIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If DefaultEngineerUIDComboBox_CACHEITEM IsNot Nothing Then
                If APSV.DataLayer.Engineer.CacheExists(DefaultEngineerUIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse DefaultEngineerUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    DefaultEngineerUIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If DeliveryOptionIDComboBox_CACHEITEM IsNot Nothing Then
                If APSV.DataLayer.DeliveryOption.CacheExists(DeliveryOptionIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse DeliveryOptionIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    DeliveryOptionIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If MachineControlSystemIDComboBox_CACHEITEM IsNot Nothing Then
                If APSV.DataLayer.MachineControlSystem.CacheExists(MachineControlSystemIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse MachineControlSystemIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    MachineControlSystemIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If MachineRangeIDComboBox_CACHEITEM IsNot Nothing Then
                If APSV.DataLayer.MachineRange.CacheExists(MachineRangeIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse MachineRangeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    MachineRangeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If MachineModelIDComboBox_CACHEITEM IsNot Nothing Then
                If APSV.DataLayer.MachineModel.CacheExists(MachineModelIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse MachineModelIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    MachineModelIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If SaleTypeIDComboBox_CACHEITEM IsNot Nothing Then
                If APSV.DataLayer.SaleType_BySalesOrder.CacheExists(SaleTypeIDComboBox_CACHEITEM.CacheItemID) = False _
                OrElse SaleTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    SaleTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reached only when nothing was cleared, so every record still set at this point was
            ' confirmed on this call.
            Return True
        End Function
    End Module
End Namespace
