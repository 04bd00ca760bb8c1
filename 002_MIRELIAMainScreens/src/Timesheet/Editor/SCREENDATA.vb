' Holds the cache handles for the timesheet editor screen and for its machine, job and engineer
' combo box lists, and reports whether they can still be used. IsValid checks the main handle
' first and then each combo handle that is set, asking its data layer whether the cache still
' exists and whether its expiry time is still ahead. The first handle that is missing or stale is
' cleared, and the whole check fails.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Namespace Timesheet.Editor
Friend Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property MachineIDComboBox_CACHEITEM As CacheItem
    Public Property JobIDComboBox_CACHEITEM As CacheItem
    Public Property EngineerUIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Stops at the first failure, so the handles after it are not checked or cleared in that call.
    ''' </summary>
    Public Function IsValid() As Boolean

        ' The main handle is required, while a combo handle left as Nothing is skipped and does
        ' not fail the check.
        If CacheItem Is Nothing Then Return False

            If Not (APSV.DataLayer.Timesheet.CacheExists(CacheItem.CacheItemID)) _
            OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                ' Once this is cleared, every later call returns False at the null check until a
                ' new handle is assigned.
                CacheItem = Nothing
                Return False
            End If

        If MachineIDComboBox_CACHEITEM IsNot Nothing Then
            If Not (APSV.DataLayer.Machine_SimpleList.CacheExists(MachineIDComboBox_CACHEITEM.CacheItemID)) _
            OrElse MachineIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                MachineIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If JobIDComboBox_CACHEITEM IsNot Nothing Then
            If Not (APSV.DataLayer.Job_SimpleList.CacheExists(JobIDComboBox_CACHEITEM.CacheItemID)) _
            OrElse JobIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                JobIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If EngineerUIDComboBox_CACHEITEM IsNot Nothing Then
            If Not (APSV.DataLayer.JobEngineer.CacheExists(EngineerUIDComboBox_CACHEITEM.CacheItemID)) _
            OrElse EngineerUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                EngineerUIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module
End Namespace
