' Module-level caches for the range being removed and the combo's range list. Being module state,
' they are shared by DataBinder, Configuration and every open instance of this screen.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace MachineRange_Merge.Editor
Module SCREENDATA
    Public Property CacheItem As CacheItem
    Public Property NewMachineRangeIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns True only when the main item exists, is still cached and unexpired, and the combo
    ''' item, if present, passes the same checks. A failing item is set to Nothing.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If
        If Not APSV.DataLayer.MachineRange.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        If NewMachineRangeIDComboBox_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.MachineRange.CacheExists(NewMachineRangeIDComboBox_CACHEITEM.CacheItemID) Or NewMachineRangeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                NewMachineRangeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function
End Module
End Namespace
