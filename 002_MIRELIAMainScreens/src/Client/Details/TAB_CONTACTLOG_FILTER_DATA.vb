Namespace Client.Details
Module TAB_CONTACTLOG_FILTER_DATA

  Public Property ContactID_CACHEITEM As MIRELIA.Common.DAL.Framework.CacheItem

#Region " Core Methods "

  ''' <summary>
  ''' The contact filter's list is checked only while its combo box is Enabled.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean

    ' Any other permission type skips both checks and falls through to True, even while
    ' ContactID_CACHEITEM is Nothing.
    If fields.ContactLog_ContactIDFilterComboBox.ControlPermissions.CurrentPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled Then
      If (ContactID_CACHEITEM Is Nothing) Then Return False

      ' A list the data layer no longer holds, or whose expiry is at or before now, is cleared so
      ' later calls stop at the Nothing check.
      If Not [Common].Helpers.APSV.DataLayer.Contact_SimpleList.CacheExists(ContactID_CACHEITEM.CacheItemID) OrElse
          ContactID_CACHEITEM.ExpiryDateTime <= Date.Now Then

        ContactID_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True

  End Function

#End Region

End Module
End Namespace
