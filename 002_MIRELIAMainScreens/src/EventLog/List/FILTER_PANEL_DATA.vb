Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers.APSV

Namespace EventLog.List
    Module FILTER_PANEL_DATA
        Public Property EventStatusID_CACHEITEM As CacheItem

        ''' <summary>
        ''' The drop-down's cache is checked only when its combo box is Enabled.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean
            If fields.EventStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                If EventStatusID_CACHEITEM Is Nothing Then Return False

                'check to see if the cache exists, and that it hasn't expired
                If (Not DataLayer.EventStatus.CacheExists(EventStatusID_CACHEITEM.CacheItemID) Or DateTime.Compare(EventStatusID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0) Then
                    EventStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function
    End Module
End Namespace
