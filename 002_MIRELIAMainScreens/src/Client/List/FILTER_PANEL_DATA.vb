' Holds module-level cache handles for the two filter combo boxes. IsValid accepts them only while
' each enabled combo's cached list still exists and has not expired.
Namespace Client.List
Module FILTER_PANEL_DATA

  Public Property RelationshipContactUID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem
  Public Property MainRegionID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem

#Region " Core Methods "

  Public Function IsValid(fields As Fields) As Boolean

	' A combo whose permission is anything but Enabled skips its check, so a missing or stale
	' handle for it cannot fail validation.
	If fields.RelationshipContactUIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
		If (RelationshipContactUID_CACHEITEM Is Nothing) Then Return False

		If Not [Common].Helpers.APSV.DataLayer.DBUser_SimpleList.CacheExists(RelationshipContactUID_CACHEITEM.CacheItemID) OrElse
			RelationshipContactUID_CACHEITEM.ExpiryDateTime <= Date.Now Then

			' Clearing the stale handle makes later calls fail at the Nothing check without
			' querying the cache store again.
			RelationshipContactUID_CACHEITEM = Nothing
			Return False
		End If
	End If

	If fields.MainRegionIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
		If (MainRegionID_CACHEITEM Is Nothing) Then Return False

		If Not [Common].Helpers.APSV.DataLayer.Region.CacheExists(MainRegionID_CACHEITEM.CacheItemID) OrElse
			MainRegionID_CACHEITEM.ExpiryDateTime <= Date.Now Then

			MainRegionID_CACHEITEM = Nothing
			Return False
		End If
	End If

	Return True

  End Function

#End Region

End Module
End Namespace
