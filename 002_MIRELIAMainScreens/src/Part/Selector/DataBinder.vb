' Moves data between the spawn parameters, the Fields state and the grid. RefreshControls and
' RefreshTabFilters_MainTab seed the part ID and main-tab filters from the spawn parameters on
' first display. Refresh_Grid then decides whether the grid is hidden or shown, and whether it is
' filled by a Part_Search query built from the search text, the filters and the part ID.
Imports CloudStreet.WinForms.Enumerations
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Constants
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures


Namespace Part.Selector
Public Class DataBinder

  Private ReadOnly _cfg As Configuration

#Region "Properties"
  Public Property IsDirty As Boolean = False
#End Region


  Public Sub New(configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub

  ''' <summary>
  ''' Permissions are reset first so that the runtime type chosen below replaces whatever the
  ''' previous run set.
  ''' </summary>
  Public Sub Refresh_Grid()
    With _cfg.Fields
      .Grid.ControlPermissions.ResetState()

      ' The grid is hidden, not queried, when there is no part ID, no search text, no selected
      ' filter and display-on-load is off. Both the conditions here and the Filters_IsSelected
      ' call are always evaluated, because And does not short-circuit.
      If .PartID Is Nothing And .SearchTextBox.Value Is Nothing And
        Not Filters_IsSelected() And
        Not _cfg.IsDisplayOnLoad Then
        .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Hidden
      Else
        .Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        ' The query runs when a part ID, search text or display-on-load is present, and on the
        ' first load before IsInitialised is set.
        If .PartID IsNot Nothing OrElse
           .SearchTextBox.Value IsNot Nothing OrElse
           Not _cfg.IsInitialised OrElse
           _cfg.IsDisplayOnLoad Then
          Grid_DATA.CacheItem = APSV.DataLayer.Part_Search.Get(.SearchTextBox.Value,
                                                               .Main_MachineModelIDFilter,
                                                               .Main_OrderTypeIDFilter,
                                                               .PartID,
                                                               .Main_IsActiveFilter)

          ' A failed search becomes a ScreenDataException. The caller's catch block then turns it
          ' into abort-and-close.
          If Not Grid_DATA.CacheItem.Success Then
            Throw New ScreenDataException(Grid_DATA.CacheItem, False)
          End If

          .Grid.RefreshGrid(Grid_DATA.CacheItem.Data)

          ' On the first load with a spawned part ID, the matching row is selected and its name is
          ' copied into the search box. If no row matches, the search text is cleared and
          ' SearchTextBox_Validated runs. That handler clears PartID and reloads the grid only if
          ' the text or filters count as changed.
          If .PartID.HasValue AndAlso Not _cfg.IsInitialised Then
            .Grid.SelectRow(.PartID.Value)
            If .Grid.CurrentRow IsNot Nothing Then
              .SearchTextBox.Value = .Grid.CurrentRow.Value(Fields.Grid_Columns.PartNameAndCode)
            Else
              .SearchTextBox.Value = Nothing
              _cfg.BusinessLogic.SearchTextBox_Validated(Nothing, Nothing)
            End If
          End If

        End If
      End If

      .Grid.ApplyPermissionType()
      ' HasFiltersChanged is cleared at the end, so SearchTextBox_Validated reloads again only
      ' after a new filter change.
      .HasFiltersChanged = False
    End With
  End Sub
  ''' <summary>
  ''' On the first load the filters reset to no machine model, no order type and IsActive False.
  ''' After that, each spawn parameter that is present overrides its filter for as long as
  ''' MainTab_IsInitialised is False.
  ''' </summary>
  Public Sub RefreshTabFilters_MainTab()
    Try
      With _cfg.Fields
        If Not _cfg.IsInitialised Then
          .Main_MachineModelIDFilter = Nothing
          .Main_OrderTypeIDFilter = Nothing
          .Main_IsActiveFilter = False
        End If

        '******SPAWN PARAMETERS
        If _cfg.SpawnParameters.Main_MachineModelID IsNot Nothing AndAlso
        Not _cfg.MainTab_IsInitialised Then
          .Main_MachineModelIDFilter = _cfg.SpawnParameters.Main_MachineModelID
        End If
        If _cfg.SpawnParameters.Main_OrderTypeID IsNot Nothing AndAlso
          Not _cfg.MainTab_IsInitialised Then
          .Main_OrderTypeIDFilter = _cfg.SpawnParameters.Main_OrderTypeID
        End If
        ' A missing IsActive spawn parameter leaves the IsActive filter False.
        If _cfg.SpawnParameters.Main_IsActive Is Nothing AndAlso
        Not _cfg.MainTab_IsInitialised Then
          .Main_IsActiveFilter = False
        End If
        If _cfg.SpawnParameters.Main_IsActive IsNot Nothing AndAlso
        Not _cfg.MainTab_IsInitialised Then
          .Main_IsActiveFilter = _cfg.SpawnParameters.Main_IsActive.Value
        End If

      End With

    Catch dex As ScreenDataException
      _cfg.SetAbortAndClose(dex.ErrorType, dex.Message, , dex.ParameterText, dex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, , ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  Public Sub RefreshControls()
    With _cfg.Fields
      WFSV.IsSuppressEvents = True

      If Not _cfg.IsInitialised Then
        .PartID = Nothing
        .PartNameAndCode = Nothing
        .SearchTextBox.Value = Nothing
      End If

      ' PartID always ends up as the spawned value, Nothing included, whatever the reset above
      ' did.
      .PartID = _cfg.SpawnParameters.PartID

      WFSV.IsSuppressEvents = False
      IsDirty = False
    End With
  End Sub

  ''' <summary>
  ''' Returns False whatever Fields holds. Refresh_Grid's hide-or-show decision therefore depends
  ''' only on the part ID, the search text and IsDisplayOnLoad.
  ''' </summary>
  Public Function Filters_IsSelected() As Boolean
    With _cfg.Fields
      Return False
    End With
  End Function
End Class
End Namespace
