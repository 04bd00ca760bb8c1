' Keeps the editor's cached data handles and checks whether they can still be used. The main item
' is required, while the two combo box items are checked only when present. Any entry that is
' missing from its cache or has expired is cleared to Nothing, and that makes IsValid fail.
Imports MIRELIA.Common.Helpers.APSV.DataLayer
Imports MIRELIA.Common.DAL.Framework

Namespace SalesOrderLine.Editor
    Module SCREENDATA

        Public Property CacheItem As CacheItem
        Public Property DeliveryOptionIDComboBox_CACHEITEM As CacheItem
        Public Property MachineIDComboBox_CACHEITEM As CacheItem

        Public Function IsValid() As Boolean

            ' A missing main item fails the check at once, unlike the optional combo box items
            ' below.
            If CacheItem Is Nothing Then
                Return False
            Else
                ' An entry whose expiry equals the current time counts as expired, and clearing it
                ' makes later calls fail at the Nothing test.
                If Not MIRELIA.Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                    CacheItem = Nothing
                    Return False
                End If
            End If

            If DeliveryOptionIDComboBox_CACHEITEM IsNot Nothing Then
                If Not MIRELIA.Common.Helpers.APSV.DataLayer.DeliveryOption.CacheExists(DeliveryOptionIDComboBox_CACHEITEM.CacheItemID) Or DeliveryOptionIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    DeliveryOptionIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Checks stop at the first failure, so a later item stays set when an earlier one
            ' fails.
            If MachineIDComboBox_CACHEITEM IsNot Nothing Then
                If Not MIRELIA.Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheExists(MachineIDComboBox_CACHEITEM.CacheItemID) Or MachineIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    MachineIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function


    End Module
End Namespace
