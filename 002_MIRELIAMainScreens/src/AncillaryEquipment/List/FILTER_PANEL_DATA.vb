' Holds the cached lookup items behind the machine range and machine filter combos and reports
' whether both are still usable. IsValid checks the machine range item first, then the machine
' item. It clears any item it finds stale, so later calls return False until a fresh item is
' assigned.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace AncillaryEquipment.List

  Module FILTER_PANEL_DATA
    Public Property MachineRangeID_CACHEITEM As CacheItem
    Public Property MachineID_CACHEITEM As CacheItem
    ''' <summary>
    ''' A lookup's cache is checked only while its combo box is Enabled; a hidden combo passes even
    ''' with no cached item.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

      If fields.MachineRangeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
        If MachineRangeID_CACHEITEM Is Nothing Then Return False
        ' An item is stale when the data layer no longer holds its cache ID or its expiry time is
        ' at or before now, so an expiry equal to the current time already fails.
        If Not APSV.DataLayer.MachineRange.CacheExists(MachineRangeID_CACHEITEM.CacheItemID) Or MachineRangeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          MachineRangeID_CACHEITEM = Nothing
          Return False
        End If
      End If

      ' This check runs only after the machine range check has passed, so a failed range check
      ' leaves the machine item untouched.
      If fields.MachineIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
        If MachineID_CACHEITEM Is Nothing Then Return False
        If Not APSV.DataLayer.Machine_SimpleList.CacheExists(MachineID_CACHEITEM.CacheItemID) Or MachineID_CACHEITEM.ExpiryDateTime <= Date.Now Then
          MachineID_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True
    End Function
  End Module

End Namespace
