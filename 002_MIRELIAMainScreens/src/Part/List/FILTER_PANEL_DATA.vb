Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Data
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers.APSV

Namespace Part.List
    Module FILTER_PANEL_DATA
        Public Property OrderTypeID_CACHEITEM As CacheItem
        Public Property MachineRangeID_CACHEITEM As CacheItem

        ''' <summary>
        ''' A drop-down's cache is checked only when its combo box is Enabled. For any other
        ''' permission that drop-down is skipped, even with no cache item.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            'get the permissions first

            If fields.OrderTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                'below we now check if the cache is valid
                'check to see if we have a cache item
                If OrderTypeID_CACHEITEM Is Nothing Then Return False

                'check to see if the cache exists, and that it hasn't expired
                If (Not DataLayer.OrderType.CacheExists(OrderTypeID_CACHEITEM.CacheItemID) Or DateTime.Compare(OrderTypeID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0) Then
                    ' Clearing the stale item makes the next call return False before reaching the
                    ' data layer.
                    OrderTypeID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            ' This check is reached only if the order type check passed, so a failed order type
            ' check leaves the machine range item untouched.
            If fields.MachineRangeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                'below we now check if the cache is valid
                'check to see if we have a cache item
                If MachineRangeID_CACHEITEM Is Nothing Then Return False

                'check to see if the cache exists, and that it hasn't expired
                If (Not DataLayer.MachineRange.CacheExists(MachineRangeID_CACHEITEM.CacheItemID) Or DateTime.Compare(MachineRangeID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0) Then
                    MachineRangeID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            'if all of the above passed then the cache must be valid
            Return True

        End Function
    End Module
End Namespace
