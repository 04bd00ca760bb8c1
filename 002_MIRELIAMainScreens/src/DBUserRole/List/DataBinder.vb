Option Explicit On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace DBUserRole.List

  ''' <summary>
  ''' Loads the roles and the grid rows of the user roles list into the shared cache items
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

        Grid_DATA.CacheItem = APSV.DataLayer.DBUserRole.Get(False, .IsNotSystemFilterCheckBox.IsChecked.Value)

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

        ' The filter is reset only on first load: system roles hidden.
        If _cfg.IsInitialised = False Then .IsNotSystemFilterCheckBox.IsChecked = True

        WFSV.IsSuppressEvents = False

        .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
      End With
    End Sub

    Public Function Filters_IsValid() As Boolean
      Return True
    End Function
  End Class
End Namespace
