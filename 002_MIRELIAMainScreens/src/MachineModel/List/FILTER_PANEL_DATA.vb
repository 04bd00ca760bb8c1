' Decides whether the machine-range filter's cached data can still be used. The cache handle sits
' in a module-wide property that every caller shares.
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Framework
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security

Namespace MachineModel.List
Friend Module FILTER_PANEL_DATA

    Public Property MachineRangeID_CACHEITEM As CacheItem

    Public Function IsValid(fields As Fields) As Boolean
        ' The check runs only when the filter combo box is enabled; otherwise the method returns
        ' True even with no cached item.
        If (CType(fields.MachineRangeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Enabled) Then
            If (MachineRangeID_CACHEITEM Is Nothing) Then Return False
            If (Not Helpers.APSV.DataLayer.MachineRange.CacheExists(MachineRangeID_CACHEITEM.CacheItemID) Or Date.Compare(MachineRangeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                ' Clearing the handle means the next call fails at the Nothing check until a new
                ' item is stored.
                MachineRangeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module
End Namespace
