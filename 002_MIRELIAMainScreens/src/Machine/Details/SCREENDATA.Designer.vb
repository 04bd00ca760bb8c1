Imports MIRELIA.Common

Namespace Machine.Details
Module SCREENDATA

    Property CacheItem As Common.DAL.Framework.CacheItem
    Property DefaultEngineerUIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Property MachineControlSystemIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

    Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        If Not Helpers.APSV.DataLayer.Machine.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Now Then
            CacheItem = Nothing
            Return False
        End If

        If DefaultEngineerUIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Helpers.APSV.DataLayer.Engineer.CacheExists(DefaultEngineerUIDComboBox_CACHEITEM.CacheItemID) Or DefaultEngineerUIDComboBox_CACHEITEM.ExpiryDateTime <= Now Then
                DefaultEngineerUIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If MachineControlSystemIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Helpers.APSV.DataLayer.MachineControlSystem.CacheExists(MachineControlSystemIDComboBox_CACHEITEM.CacheItemID) Or MachineControlSystemIDComboBox_CACHEITEM.ExpiryDateTime <= Now Then
                MachineControlSystemIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module
End Namespace
