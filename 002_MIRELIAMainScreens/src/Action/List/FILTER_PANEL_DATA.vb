Namespace Action.List
Module FILTER_PANEL_DATA

  ''' <summary>
  ''' Filled by DataBinder.RefreshMainFilters, cleared by Configuration.ShowScreen, and shared by
  ''' every instance as a module member.
  ''' </summary>
  Public Property ActionFilterID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem

#Region " Core Methods "

  ''' <summary>
  ''' The action filter's list is checked while its combo box is Enabled.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean

	If fields.ActionFilterIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
		If (ActionFilterID_CACHEITEM Is Nothing) Then Return False

		If Not [Common].Helpers.APSV.DataLayer.ActionFilter.CacheExists(ActionFilterID_CACHEITEM.CacheItemID) OrElse
			ActionFilterID_CACHEITEM.ExpiryDateTime <= Date.Now Then

			' A missing or expired item is dropped, so Configuration.Refresh reloads the filters.
			ActionFilterID_CACHEITEM = Nothing
			Return False
		End If
	End If

	' Also reached when the combo box is not Enabled.
	Return True

  End Function

#End Region

End Module
End Namespace
