' RefreshMainFilters resets and reloads the event status, From and To filters, and Refresh_Grid
' builds its event log query from those same values. Their results go into the module-level
' FILTER_PANEL_DATA and Grid_DATA cache items, where other code can later test them for expiry.
' Any result that reports failure is thrown as ScreenDataException. Filters_IsValid writes the
' date message and gives RefreshMainFilters the value that enables or disables the Filter button.
Option Explicit On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures

Namespace EventLog.List

  ''' <summary>
  ''' Loads the event log rows and the filter lists into the shared cache items and the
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

        ' Queries the list by the selected status and the date range; the status and the To date
        ' may be Nothing.
        Grid_DATA.CacheItem = APSV.DataLayer.EventLog_List.Get(.EventStatusIDFilterComboBox.SelectedValue, .FromDateFilterDatePicker.Value, .ToDateFilterDatePicker.Value)

        ' A failed result is thrown before the grid is changed, so the grid keeps its old rows.
        If Grid_DATA.CacheItem.Success = False Then
          Throw New ScreenDataException(Grid_DATA.CacheItem)
        End If

        ' The grid is enabled and marked clean, reloaded, and then has its permission applied.
        ' Applying last makes the Enabled state take effect on the new rows.
        .Grid.ControlPermissions.RuntimePermissionType = Security.PermissionType.Enabled
        .Grid.IsDirty = False
        .Grid.RefreshGrid(Grid_DATA.CacheItem.Data, Nothing)
        .Grid.ControlPermissions.ApplyPermissionType()

      End With
    End Sub
    Public Sub RefreshMainFilters()
      With _cfg.Fields

        ' The suppress-events flag is held while the filter values and the status list change. The
        ' Finally releases it even when the status query fails.
        WFSV.IsSuppressEvents = True
        Try

        ' These defaults are set only before initialisation: no status, From seven days before
        ' today and To empty, which makes the first load cover the last week. Later refreshes keep
        ' the user's choices.
        If _cfg.IsInitialised = False Then
          .EventStatusIDFilterComboBox.SelectedValue = Nothing
          .FromDateFilterDatePicker.Value = Date.Today.AddDays(-7)
          .ToDateFilterDatePicker.Value = Nothing
        End If

        ' The status list is fetched afresh on each call and replaces the cached item.
        FILTER_PANEL_DATA.EventStatusID_CACHEITEM = APSV.DataLayer.EventStatus.Get()

        If FILTER_PANEL_DATA.EventStatusID_CACHEITEM.Success = False Then
          Throw New ScreenDataException(FILTER_PANEL_DATA.EventStatusID_CACHEITEM)
        End If

        ' Fills the combo box from the status rows, using their ID and name fields.
        .EventStatusIDFilterComboBox.Initialize(FILTER_PANEL_DATA.EventStatusID_CACHEITEM.Data, EventStatus.Fields.EVENTSTATUSID, EventStatus.Fields.EVENTSTATUSNAME)

        Finally
          WFSV.IsSuppressEvents = False
        End Try

        ' With the first-load defaults, To is empty, so the date check passes and the Filter
        ' button is enabled.
        If _cfg.DataBinder.Filters_IsValid Then
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Enabled
        Else
          .FilterPanelFilterButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Disabled
        End If
      End With
    End Sub

    ''' <summary>
    ''' The From date may not lie after the To date; the filter panel says so.
    ''' </summary>
    Public Function Filters_IsValid() As Boolean
      With _cfg.Fields

        Dim isValid As Boolean = True
        ' Clearing the caption on every call removes a stale message once the dates are fixed.
        .Filter_ValidationLabel.Caption = ""

        ' Compares dates without their times, and skips the check when either date is missing.
        ' From on the same day as To passes; From a day after To fails.
        If .FromDateFilterDatePicker.Value.HasValue AndAlso .ToDateFilterDatePicker.Value.HasValue AndAlso .FromDateFilterDatePicker.Value.Value.Date > .ToDateFilterDatePicker.Value.Value.Date Then
          .Filter_ValidationLabel.Caption = "The From Date is after the To Date."
          isValid = False
        End If

        Return isValid

      End With
    End Function
  End Class
End Namespace
