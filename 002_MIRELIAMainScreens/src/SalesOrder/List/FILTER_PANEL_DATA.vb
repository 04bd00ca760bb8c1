' Remembers the cache entries behind the order type, machine and order status filter combo boxes,
' and decides whether they can still be reused. IsValid checks only the combos whose permission is
' Enabled. It returns False as soon as one of them has no entry, or an entry that has left the
' cache or expired.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace SalesOrder.List
Module FILTER_PANEL_DATA

	Property OrderTypeID_CACHEITEM As CacheItem = Nothing
	Property MachineID_CACHEITEM As CacheItem = Nothing
	Property OrderStatusID_CACHEITEM As CacheItem = Nothing

	''' <summary>
	''' Disabled combos are skipped, so True means that every enabled combo's entry is present and
	''' unexpired.
	''' </summary>
	Function IsValid(ByVal fields As Fields) As Boolean
		If fields.OrderTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
			If OrderTypeID_CACHEITEM Is Nothing Then Return False
			' An entry whose expiry equals the current time counts as stale, and clearing it makes
			' later calls return False at the Is Nothing check.
			If Not APSV.DataLayer.[OrderType].CacheExists(OrderTypeID_CACHEITEM.CacheItemID) Or OrderTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
				OrderTypeID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If fields.MachineIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
			If MachineID_CACHEITEM Is Nothing Then Return False
			If Not APSV.DataLayer.[Machine_SimpleList].CacheExists(MachineID_CACHEITEM.CacheItemID) Or MachineID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
				MachineID_CACHEITEM = Nothing
				Return False
			End If
		End If
		If fields.OrderStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
			If OrderStatusID_CACHEITEM Is Nothing Then Return False
			If Not APSV.DataLayer.[OrderStatus].CacheExists(OrderStatusID_CACHEITEM.CacheItemID) Or OrderStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
				OrderStatusID_CACHEITEM = Nothing
				Return False
			End If
		End If
		Return True
	End Function

End Module
End Namespace
