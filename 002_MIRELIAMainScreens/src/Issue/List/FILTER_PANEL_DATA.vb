' Keeps one cached-lookup reference for each filter combo box (machine, job, issue status, action
' priority, region) and reports whether all of them can still be reused. IsValid checks the
' filters in that fixed order and stops at the first failure, so filters after the failing one are
' not cleared in that call. The references live in a module, so every caller shares the same
' values.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Controls
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Main.Screens.Issue.List

Namespace Issue.List
Friend Module FILTER_PANEL_DATA

  Private _MachineID_CACHEITEM As CacheItem
  Public Property MachineID_CACHEITEM() As CacheItem
    Get
      Return _MachineID_CACHEITEM
    End Get
    Set(value As CacheItem)
      _MachineID_CACHEITEM = value
    End Set
  End Property

  Private _JobID_CACHEITEM As CacheItem
  Public Property JobID_CACHEITEM() As CacheItem
    Get
      Return _JobID_CACHEITEM
    End Get
    Set(value As CacheItem)
      _JobID_CACHEITEM = value
    End Set
  End Property
  Private _FilterIssueStatusID_CACHEITEM As CacheItem
  Public Property FilterIssueStatusID_CACHEITEM() As CacheItem
    Get
      Return _FilterIssueStatusID_CACHEITEM
    End Get
    Set(value As CacheItem)
      _FilterIssueStatusID_CACHEITEM = value
    End Set
  End Property
  Private _ActionPriorityID_CACHEITEM As CacheItem
  Public Property ActionPriorityID_CACHEITEM() As CacheItem
    Get
      Return _ActionPriorityID_CACHEITEM
    End Get
    Set(value As CacheItem)
      _ActionPriorityID_CACHEITEM = value
    End Set
  End Property
  Private _RegionID_CACHEITEM As CacheItem
  Public Property RegionID_CACHEITEM() As CacheItem
    Get
      Return _RegionID_CACHEITEM
    End Get
    Set(value As CacheItem)
      _RegionID_CACHEITEM = value
    End Set
  End Property

  ''' <summary>
  ''' A filter is checked only when its combo box permission is ReadOnly or higher, so a hidden
  ''' filter may have no cache item without failing the check.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean

    ' This relies on the permission enum's order: values below ReadOnly skip the whole block.
    If fields.MachineIDFilterComboBox.ControlPermissions.CurrentPermissionType >= CloudStreet.WinForms.Security.PermissionType.ReadOnly Then
      If (MachineID_CACHEITEM Is Nothing) Then Return False
      ' Or evaluates both sides, which is harmless here because the item was already shown not to
      ' be Nothing. An expiry equal to DateTime.Now already counts as stale.
      If ((Not APSV.DataLayer.Machine_SimpleList.CacheExists(MachineID_CACHEITEM.CacheItemID)) Or (MachineID_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
        ' The stale item is cleared so the next call fails at the Nothing check without asking the
        ' data layer again.
        MachineID_CACHEITEM = Nothing
        Return False
      End If

    End If

    If fields.JobIDFilterComboBox.ControlPermissions.CurrentPermissionType >= CloudStreet.WinForms.Security.PermissionType.ReadOnly Then
      If (JobID_CACHEITEM Is Nothing) Then Return False
      If ((Not APSV.DataLayer.Job_SimpleList.CacheExists(JobID_CACHEITEM.CacheItemID)) Or (JobID_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
        JobID_CACHEITEM = Nothing
        Return False
      End If

    End If

    If fields.FilterIssueStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType >= CloudStreet.WinForms.Security.PermissionType.ReadOnly Then
      If (FilterIssueStatusID_CACHEITEM Is Nothing) Then Return False
      If ((Not APSV.DataLayer.IssueStatus.CacheExists(FilterIssueStatusID_CACHEITEM.CacheItemID)) Or (FilterIssueStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
        FilterIssueStatusID_CACHEITEM = Nothing
        Return False
      End If

    End If

    If fields.ActionPriorityIDFilterComboBox.ControlPermissions.CurrentPermissionType >= CloudStreet.WinForms.Security.PermissionType.ReadOnly Then
      If (ActionPriorityID_CACHEITEM Is Nothing) Then Return False
      If ((Not APSV.DataLayer.ActionPriority.CacheExists(ActionPriorityID_CACHEITEM.CacheItemID)) Or (ActionPriorityID_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
        ActionPriorityID_CACHEITEM = Nothing
        Return False
      End If

    End If

    If fields.RegionIDFilterComboBox.ControlPermissions.CurrentPermissionType >= CloudStreet.WinForms.Security.PermissionType.ReadOnly Then
      If (RegionID_CACHEITEM Is Nothing) Then Return False
      If ((Not APSV.DataLayer.Region.CacheExists(RegionID_CACHEITEM.CacheItemID)) Or (RegionID_CACHEITEM.ExpiryDateTime <= DateTime.Now)) Then
        RegionID_CACHEITEM = Nothing
        Return False
      End If

    End If

    ' This is reached only when every permitted filter holds a live, unexpired cache item.
    Return True

  End Function

End Module
End Namespace
