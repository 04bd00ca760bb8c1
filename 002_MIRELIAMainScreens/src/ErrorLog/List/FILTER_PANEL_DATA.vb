Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers.APSV

Namespace ErrorLog.List
    Module FILTER_PANEL_DATA
        Public Property ErrorTypeID_CACHEITEM As CacheItem

        ''' <summary>
        ''' The drop-down's cache is checked only when its combo box is Enabled.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean
            If fields.ErrorTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
                If ErrorTypeID_CACHEITEM Is Nothing Then Return False

                'check to see if the cache exists, and that it hasn't expired
                If (Not DataLayer.ErrorType.CacheExists(ErrorTypeID_CACHEITEM.CacheItemID) Or DateTime.Compare(ErrorTypeID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0) Then
                    ErrorTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function
    End Module
End Namespace
