Imports CloudStreet.WinForms.Data
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Helpers.APSV
Namespace Part.List
    ''' <summary>
    ''' Clearing the stale item makes later calls fail at the Nothing check without querying the
    ''' data layer. An expiry equal to now counts as expired.
    ''' </summary>
    Module Grid_DATA

        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean

            'check to see if we have a cache item
            If CacheItem Is Nothing Then

                Return False

            End If

            'check to see if the cache exists, and that it hasn't expired
            If (Not DataLayer.Part_List.CacheExists(CacheItem.CacheItemID) Or DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0) Then

                ' Clearing the stale item makes later calls fail at the Nothing check without
                ' querying the data layer. An expiry equal to now counts as expired.
                CacheItem = Nothing
                Return False

            End If

            'if all of the above passed then the cache must be valid
            Return True

        End Function

    End Module
End Namespace
