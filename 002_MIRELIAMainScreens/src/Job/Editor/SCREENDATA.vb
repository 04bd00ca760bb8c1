' Holds cache references that are shared at module level: one for the job data and one each for
' the call-type and machine lists. IsValid checks the main entry first, then each list entry that
' is set. It asks the matching data layer whether the entry still exists and compares the entry's
' expiry with the current time. It clears any stale reference to Nothing and reports False, so the
' next check sees no cache.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Job.Editor
    Module SCREENDATA
        Public Property CacheItem As CacheItem
        Public Property JobTypeIDComboBox_CACHEITEM As CacheItem
        Public Property MachineIDComboBox_CACHEITEM As CacheItem

        Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                ' Or, not OrElse, so both conditions run. An expiry equal to the current moment
                ' counts as expired: expiring at 10:00 fails at 10:00.
                If Not (APSV.DataLayer.Job.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then
                    CacheItem = Nothing
                    Return False
                Else
                    ' A list cache left as Nothing does not fail the check; only one that is set
                    ' but stale does. A stale call-type cache returns at once, so the machine
                    ' cache is not checked on that call.
                    If Not JobTypeIDComboBox_CACHEITEM Is Nothing Then
                        If Not (APSV.DataLayer.JobType.CacheExists(JobTypeIDComboBox_CACHEITEM.CacheItemID)) Or (JobTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                            JobTypeIDComboBox_CACHEITEM = Nothing
                            Return False
                        End If
                    End If
                    If Not MachineIDComboBox_CACHEITEM Is Nothing Then
                        If Not (APSV.DataLayer.Machine_SimpleList.CacheExists(MachineIDComboBox_CACHEITEM.CacheItemID)) Or (MachineIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                            MachineIDComboBox_CACHEITEM = Nothing
                            Return False
                        End If
                    End If
                    Return True
                End If
            End If
        End Function
    End Module
End Namespace
