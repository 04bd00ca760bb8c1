Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Framework

Namespace SparePart.List
Friend Module FILTER_PANEL_DATA

#Region " Data cache "

    Public Property MachineRangeID_CACHEITEM As CacheItem

    Public Property MachineID_CACHEITEM As CacheItem

    ''' <summary>
    ''' A combo box's cache is checked only when its permission is Enabled; any other permission
    ''' skips that check and counts as valid.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        '// check MachineRangeIDFilterComboBox
        If (fields.MachineRangeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) Then
            If MachineRangeID_CACHEITEM Is Nothing _
                OrElse MIRELIA.Common.Helpers.APSV.DataLayer.MachineRange.CacheExists(MachineRangeID_CACHEITEM.CacheItemID) = False _
                OrElse (DateTime.Compare(MachineRangeID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0) Then
                ' Cache has been purged or we are past the expiry date
                MachineRangeID_CACHEITEM = Nothing
                ' Returns at the first stale cache, so the machine cache is neither checked nor
                ' cleared when the range cache fails.
                Return False
            End If
        End If

        '// check MachineIDFilterComboBox 
        If (fields.MachineIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled) Then
            If MachineID_CACHEITEM Is Nothing _
                OrElse MIRELIA.Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheExists(MachineID_CACHEITEM.CacheItemID) = False _
                OrElse (DateTime.Compare(MachineID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0) Then
                ' Cache has been purged or we are past the expiry date
                MachineID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

#End Region

End Module
End Namespace
