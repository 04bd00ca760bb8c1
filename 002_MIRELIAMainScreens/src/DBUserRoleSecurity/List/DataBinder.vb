Option Explicit On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace DBUserRoleSecurity.List

  ''' <summary>
  ''' Loads the role filter list and the grid rows of the role permissions list into the shared cache items
  ''' and the Fields controls.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub

    ''' <summary>
    ''' When True, the next Refresh reloads the filter lists.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub Refresh_Grid()
      With _cfg.Fields

        Grid_DATA.CacheItem = APSV.DataLayer.DBUserRoleSecurity_List.Get(.UserRoleIDFilterComboBox.SelectedValue)

        If Grid_DATA.CacheItem.Success = False Then
          Throw New ScreenDataException(Grid_DATA.CacheItem)
        End If

        .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
        .Grid.ControlPermissions.ApplyPermissionType()

      End With
    End Sub

    Public Sub RefreshMainFilters()
      With _cfg.Fields

        WFSV.IsSuppressEvents = True
        Try

        ' The filter is reset only on first load, to the role handed over by the caller.
        If _cfg.IsInitialised = False Then .UserRoleIDFilterComboBox.SelectedValue = Nothing

        '-- User Role (Combo)
        FILTER_PANEL_DATA.UserRoleID_CACHEITEM = APSV.DataLayer.DBUserRole.Get()

        If FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Success = False Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.UserRoleID_CACHEITEM)
        End If

        .UserRoleIDFilterComboBox.Initialize(FILTER_PANEL_DATA.UserRoleID_CACHEITEM.Data, MIRELIA.Common.DAL.Silos.DBUserRole.Fields.USERROLEID, MIRELIA.Common.DAL.Silos.DBUserRole.Fields.USERROLENAME)

        If _cfg.IsInitialised = False Then .UserRoleIDFilterComboBox.SelectedValue = _cfg.SpawnParameters.UserRoleID

        Finally
          WFSV.IsSuppressEvents = False
        End Try

        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      End With
    End Sub

    Public Function Filters_IsValid() As Boolean
      Return True
    End Function
  End Class
End Namespace
