' Tracks the cache entries behind a timesheet list grid and its filter combo boxes, and checks
' whether each entry can still be reused. Each IsValid check clears an entry that has expired or
' whose cache no longer exists in the data layer, and returns False so the caller reloads it.
' SpawnParameters holds optional client, job and machine values and flags whether any of them was
' supplied.
Imports MIRELIA.Common.Helpers.APSV
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Namespace Timesheet.List


	Module Grid_DATA


		Property CacheItem As CacheItem


		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False
			' Or does not short-circuit, so CacheExists runs even when the expiry test alone would
			' fail; an expiry equal to the current time counts as expired.
			If Not Common.Helpers.APSV.DataLayer.TimesheetList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
				CacheItem = Nothing
				Return False
			Else
				Return True
			End If

		End Function

	End Module


	Module FILTER_PANEL_DATA


		Property MachineID_CACHEITEM As CacheItem
		Property EngineerUID_CACHEITEM As CacheItem


		Public Function IsValid(fields As Fields) As Boolean

			' A combo's cache is checked only when its permission is Enabled; otherwise its entry
			' is ignored and may stay Nothing.
			If fields.MachineIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
				If MachineID_CACHEITEM Is Nothing Then Return False
				If Not Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheExists(MachineID_CACHEITEM.CacheItemID) Or MachineID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					MachineID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If fields.EngineerUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
				If EngineerUID_CACHEITEM Is Nothing Then Return False
				If Not Common.Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(EngineerUID_CACHEITEM.CacheItemID) Or EngineerUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					EngineerUID_CACHEITEM = Nothing
					Return False
				End If
			End If

			' Reached only when every enabled combo has a live cache entry.
			Return True

		End Function

	End Module


	Public Class SpawnParameters

		Implements CloudStreet.WinForms.Interfaces.ISpawnParameters


		Property HasSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

		Property HasVisibleFilterSpawnCallValue As Boolean = False Implements CloudStreet.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue


		Private _ClientID As Integer? = Nothing
		Property ClientID As Integer?
			Set(ByVal value As Integer?)
				_ClientID = value
				' These flags are only ever set to True, so assigning Nothing later does not clear
				' them; they record that a value was supplied at some point.
				If value.HasValue Then HasSpawnCallValue = True
				If value.HasValue Then HasVisibleFilterSpawnCallValue = True
			End Set
			Get
				Return _ClientID
			End Get
		End Property

		Private _JobNumber As Integer? = Nothing
		Property JobNumber As Integer?
			Set(ByVal value As Integer?)
				_JobNumber = value
				If value.HasValue Then HasSpawnCallValue = True
				If value.HasValue Then HasVisibleFilterSpawnCallValue = True
			End Set
			Get
				Return _JobNumber
			End Get
		End Property

		Private _MachineID As Integer? = Nothing
		Property MachineID As Integer?
			Set(ByVal value As Integer?)
				_MachineID = value
				If value.HasValue Then HasSpawnCallValue = True
				If value.HasValue Then HasVisibleFilterSpawnCallValue = True
			End Set
			Get
				Return _MachineID
			End Get
		End Property

	End Class

End Namespace
