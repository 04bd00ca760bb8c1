' Keeps one cache item for each job-list filter combo box (job type, machine, job status, minimum
' engineer and main region) as shared module state. IsValid checks only the filters whose combo
' box permission is Enabled. For each of those, the item must be set, must still exist in its own
' data-layer cache, and must not have expired. A stale item is cleared here, so whoever loads the
' lists must assign the property again before the filters count as valid.
Imports MIRELIA.Common.DAL.Framework

Namespace Job.List
Friend Module FILTER_PANEL_DATA
	''' <summary>
	''' Each property is checked against a different data-layer cache in IsValid, for example this
	''' one against JobType and MachineID against Machine_SimpleList.
	''' </summary>
	Public Property JobTypeID_CACHEITEM As CacheItem
	Public Property MachineID_CACHEITEM As CacheItem
	Public Property JobStatusID_CACHEITEM As CacheItem
	Public Property MinEngineerUID_CACHEITEM As CacheItem
  Public Property MainRegionID_CACHEITEM As CacheItem

	''' <summary>
	''' Filters without Enabled permission are skipped, so their cache items may be Nothing and still
	''' pass. Returns False at the first failing filter; later filters are neither checked nor
	''' cleared.
	''' </summary>
	Public Function IsValid(fields As Fields) As Boolean
		If fields.JobTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
			If JobTypeID_CACHEITEM Is Nothing Then
				Return False
			End If
			' An item whose expiry equals the current time already counts as expired because the
			' test uses <=. Clearing the item makes later calls fail at the Nothing check without
			' querying the cache again.
			If Common.Helpers.APSV.DataLayer.JobType.CacheExists(JobTypeID_CACHEITEM.CacheItemID) = False OrElse JobTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
				JobTypeID_CACHEITEM = Nothing
				Return False
			End If
		End If

		If fields.MachineIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
			If MachineID_CACHEITEM Is Nothing Then
				Return False
			End If
			If Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheExists(MachineID_CACHEITEM.CacheItemID) = False OrElse MachineID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
				MachineID_CACHEITEM = Nothing
				Return False
			End If
		End If

		If fields.JobStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
			If JobStatusID_CACHEITEM Is Nothing Then
				Return False
			End If
			If Common.Helpers.APSV.DataLayer.JobStatus.CacheExists(JobStatusID_CACHEITEM.CacheItemID) = False OrElse JobStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
				JobStatusID_CACHEITEM = Nothing
				Return False
			End If
		End If

		If fields.MinEngineerUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
			If MinEngineerUID_CACHEITEM Is Nothing Then
				Return False
			End If
			If Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(MinEngineerUID_CACHEITEM.CacheItemID) = False OrElse MinEngineerUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
				MinEngineerUID_CACHEITEM = Nothing
				Return False
			End If
		End If

    ' The region filter follows the same pattern and is checked last, so it is only reached once
    ' every earlier enabled filter has passed.
    If fields.MainRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
      If MainRegionID_CACHEITEM Is Nothing Then
        Return False
      End If
      If Common.Helpers.APSV.DataLayer.Region.CacheExists(MainRegionID_CACHEITEM.CacheItemID) = False OrElse MainRegionID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
        MainRegionID_CACHEITEM = Nothing
        Return False
      End If
    End If

    ' Reached only when every enabled filter holds a live item. If no combo box is Enabled, True
    ' is returned even when all five items are Nothing.
    Return True
	End Function
End Module
End Namespace
