Namespace Supplier.List
Module FILTER_PANEL_DATA

  Public Property MainRegionID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem

#Region " Core Methods "

  ''' <summary>
  ''' Only the region filter has a list to check; the search text passes without a cache item.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean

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
