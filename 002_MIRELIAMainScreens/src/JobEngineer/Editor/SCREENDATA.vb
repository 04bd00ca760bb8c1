' Keeps the screen's cached job-engineer record and engineer list as module-level state, shared by
' every caller of this module. IsValid reports whether the record is still usable. The record must
' exist in the data-layer cache and be unexpired. The engineer list, when present, must pass the
' same checks. Any stale item is cleared.
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports MIRELIA.Common.Helpers

Namespace JobEngineer.Editor
  Module SCREENDATA

    Private _CacheItem As Common.DAL.Framework.CacheItem
    Public Property CacheItem As Common.DAL.Framework.CacheItem
      Get
        Return _CacheItem
      End Get
      Set(value As Common.DAL.Framework.CacheItem)
        _CacheItem = value
      End Set
    End Property

    Private _EngineerUIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property EngineerUIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
      Get
        Return _EngineerUIDComboBox_CACHEITEM
      End Get
      Set(value As Common.DAL.Framework.CacheItem)
        _EngineerUIDComboBox_CACHEITEM = value
      End Set
    End Property

    ''' <summary>
    ''' Returns False when no record is cached. A missing engineer list does not fail the check.
    ''' </summary>
    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False
      ' Or evaluates both operands, so the expiry is read even when CacheExists is False. An
      ' expiry equal to the current time counts as expired.
      If (Not APSV.DataLayer.JobEngineer.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= Date.Now Then
        ' Clearing the stale record makes later calls return False at the first check.
        CacheItem = Nothing
        Return False
      End If

      ' Only a cached list is checked. If it is stale, it is cleared and the whole check returns
      ' False.
      If EngineerUIDComboBox_CACHEITEM IsNot Nothing Then
        If (Not APSV.DataLayer.Engineer.CacheExists(EngineerUIDComboBox_CACHEITEM.CacheItemID)) Or EngineerUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
          EngineerUIDComboBox_CACHEITEM = Nothing
          Return False
        End If
      End If

      Return True

    End Function

  End Module
End Namespace
