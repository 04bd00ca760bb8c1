Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers.APSV

Namespace DBUser.List
    Module FILTER_PANEL_DATA
        Public Property UserRoleID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            ' With the role combo not enabled, the cache is not checked and the filter data counts
            ' as valid.
            If fields.UserRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                If UserRoleID_CACHEITEM Is Nothing Then Return False

                'check to see if the cache exists, and that it hasn't expired
                If (Not DataLayer.DBUserRole.CacheExists(UserRoleID_CACHEITEM.CacheItemID) Or DateTime.Compare(UserRoleID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0) Then
                    ' A missing or expired item is dropped; an expiry equal to the current time
                    ' already counts as expired, and the next call returns False at the Nothing
                    ' check without a cache lookup.
                    UserRoleID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True

        End Function
    End Module
End Namespace
