' Refresh_Grid stores the data layer result in the shared Grid_DATA module before checking it. A
' failed result therefore stays cached while ScreenDataException carries it to the caller's abort
' handling. On success the grid is enabled, marked clean and refilled, and permissions are applied
' last.
Option Explicit On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace RemoteServer.List

  ''' <summary>
  ''' Loads the remote servers rows into the shared cache items and the
  ''' Fields controls.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
      _cfg = configuration
    End Sub
    Public Property IsDirty As Boolean = False

    Public Sub Refresh_Grid()
      With _cfg.Fields

        Grid_DATA.CacheItem = APSV.DataLayer.RemoteServer.Get()

        If Grid_DATA.CacheItem.Success = False Then
          Throw New ScreenDataException(Grid_DATA.CacheItem)
        End If

        .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
        ' IsDirty is cleared before RefreshGrid runs, so the freshly loaded rows start clean.
        .Grid.IsDirty = False
        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
        .Grid.ControlPermissions.ApplyPermissionType()

      End With
    End Sub
  End Class
End Namespace
