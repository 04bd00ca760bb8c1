' Holds module-wide cache handles for the issue editor: the issue row read by DataBinder and the
' machine list loaded for the chosen client. IsValid returns False, and clears the handle, when
' the issue cache is missing, gone or expired, or when a loaded machine cache is gone or expired.
Namespace Issue.Editor

Friend Module SCREENDATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Property MachineIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

#Region " IsValid "

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing OrElse
          (Not Common.Helpers.APSV.DataLayer.Issue.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= DateTime.Now) Then

            CacheItem = Nothing

            Return False

        Else

            ' A machine cache that was never loaded does not make the data invalid.
            If Not MachineIDComboBox_CACHEITEM Is Nothing AndAlso
              (Not Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheExists(MachineIDComboBox_CACHEITEM.CacheItemID) Or
                MachineIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

                MachineIDComboBox_CACHEITEM = Nothing

                Return False

            Else

                Return True

            End If

        End If

    End Function

#End Region

End Module

End Namespace
