' Loads the machine list for the current filter values, merges pending row errors into it, and
' keeps the filter fields that drive that load. RefreshMainFilters seeds the filters from spawn
' parameters before the screen is initialised and then enables or disables the filter button.
' Filters_IsValid decides whether a search may run. Refresh_Grid queries the data layer, adds
' error-tracking columns, merges Grid.ErrorData rows, then binds the table to the grid. Shared
' state lives on the configuration's Fields, the Grid_DATA cache and the IsDirty flag that
' Configuration.Refresh reads.
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.Helpers

Namespace Machine.List

Public Class DataBinder
   Private ReadOnly _cfg As Configuration

   ''' <summary>
   ''' When true, Configuration.Refresh reloads the main filters even after initialisation; this
   ''' class exposes it but never changes it.
   ''' </summary>
   Public Property IsDirty As Boolean = False

   Sub New(ByVal configuration As Configuration)
      _cfg = configuration
   End Sub

   ''' <summary>
   ''' The query uses search text, client ID, confirmed-order flag and order number from the
   ''' filters, and the result is stored in Grid_DATA.CacheItem before the success check.
   ''' </summary>
   Public Sub Refresh_Grid()
      Dim screenFields As Fields = _cfg.Fields

      ''=========================================================================================
      '' Binds data to the grid	
      Grid_DATA.CacheItem = APSV.DataLayer.Machine_List.Get(screenFields.DBSearchTextFilterTextBox.Value, screenFields.ClientID, screenFields.IsConfirmedOrderFilter,
                                                               screenFields.OrderNoFilterTextBox.Value)
      ' A failed load throws a ScreenDataException carrying the failed cache item, so nothing
      ' below runs.
      If Not Grid_DATA.CacheItem.Success Then Throw New MIRELIA.Common.Structures.ScreenDataException(Grid_DATA.CacheItem, False, False)
      ' The grid is enabled at runtime only after a successful load.
      screenFields.Grid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

      ''=========================================================================================
      '' Setups grid error columns
      Dim data As DataTable = Grid_DATA.CacheItem.Data

      ' Five tracking columns are appended to the freshly loaded table, and their defaults mark
      ' each loaded row valid, not deleted, unchanged and error-free; error rows copied in below
      ' overwrite these values.
      With data.Columns
         .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
         .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
         .Add(New DataColumn(Fields.Grid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
         .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
         .Add(New DataColumn(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
      End With

      ''=========================================================================================
      '' Attach error data to the grid (Error handling only - ignore for search)

      If screenFields.Grid.ErrorData IsNot Nothing Then
         ' Gets one entry for each error row whose MachineID no longer appears in the fresh data.
         Dim errorText As New List(Of String)

         For Each errorRow As DataRow In screenFields.Grid.ErrorData.Rows
            ' Error rows are matched to fresh rows by MachineID; an error row with a null
            ' MachineID is inserted as a new row instead of being matched.
            Dim rowMachineId As Integer? = errorRow.Field(Of Integer?)(Fields.Grid_Columns.MachineID.ColumnName)

            If rowMachineId.HasValue Then
               ' Loops through grid rows to find matching machine_no
               Dim gridRows As IEnumerable(Of DataRow) = From row As DataRow In data.Rows
                                                         Where row.Field(Of Integer?)(Fields.Grid_Columns.MachineID.ColumnName) = rowMachineId
                                                         Select row

               ' An unmatched ID with error text 'Save failed *Name required' gives an entry of
               ' the MachineID column name, ': ' and the ID, a line break, then '*Name required'
               ' and a break; with no asterisk or null text only the first line is added.
               If Not gridRows.Any Then
                  ' Error: associated grid row was deleted by another user so could not be updated by this one - shows message box at end
                  Dim errorMessage As String = errorRow.Field(Of String)(Fields.Grid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' The part from the first asterisk onward is kept, so any text before the
                  ' asterisk is dropped from the message.
                  errorText.Add(String.Format("{0}: {1}{2}{3}",
                                                  Fields.Grid_Columns.MachineID.ColumnName, rowMachineId, vbCrLf, If(errorMessage?.Contains("*"), errorMessage.Substring(errorMessage.IndexOf("*")) + vbCrLf, "")))
               Else
                  ' Updates grid row using index
                  data.Rows.Item(data.Rows.IndexOf(gridRows.ElementAtOrDefault(0))).ItemArray = errorRow.ItemArray

               End If
            Else
               ' Inserts row into top of grid
               Dim InsertRow As DataRow = data.NewRow
               ' The values are copied column for column, so ErrorData must use the same column
               ' order as the loaded table, including the five added columns.
               InsertRow.ItemArray = errorRow.ItemArray
               ' Index 0 puts each inserted row above all loaded rows, so several such rows end up
               ' in the reverse of their ErrorData order.
               data.Rows.InsertAt(InsertRow, 0)
            End If
         Next

         ' The message box appears only when at least one error row could not be placed.
         If errorText.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}",
                                          vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorText.ToArray)), False)
         End If

         ' If any error row was placed, either matched or inserted, the error button column
         ' becomes read-only; if every error row was unplaceable, for example 3 error rows giving
         ' 3 entries, it is disabled.
         If screenFields.Grid.ErrorData.Rows.Count > errorText.Count Then
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
         Else
            Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
         End If

         ' The grid's dirty flag records whether error data was merged in this refresh: true here,
         ' false in the branch below.
         screenFields.Grid.IsDirty = True
      Else
         Fields.Grid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
         screenFields.Grid.IsDirty = False
      End If

      ' ErrorData is used once, so the next refresh shows plain data unless new errors are
      ' attached.
      screenFields.Grid.ErrorData = Nothing

      ' Permissions are applied after binding so the runtime Enabled setting and the error-button
      ' setting take effect on the newly bound grid.
      screenFields.Grid.RefreshGrid(data, Nothing)
      screenFields.Grid.ControlPermissions.ApplyPermissionType()
   End Sub

   ''' <summary>
   ''' Filters are reset and seeded only while the screen is not initialised; after that, a call
   ''' only refreshes the client display name and the filter button state.
   ''' </summary>
   Public Sub RefreshMainFilters()
      Dim Fields As Fields = _cfg.Fields

      ' Suppression is switched on around the programmatic value changes, and the Finally switches
      ' it off again even if the client lookup throws.
      WFSV.IsSuppressEvents = True
      Try

      ' Reset the values so that content is NOT showing
      If Not _cfg.IsInitialised Then
         Fields.ClientID = Nothing
         Fields.OrderNoFilterTextBox.Value = Nothing
         Fields.DBSearchTextFilterTextBox.Value = Nothing
         Fields.IsConfirmedOrderFilter = False
      End If

      ' Setup filters
      If Not _cfg.IsInitialised Then
         ' With a spawn call value, the client and search text come from the spawn parameters and
         ' the confirmed-order flag stays False; without one, only the confirmed-order flag is
         ' turned on, which by itself does not count as a selected filter.
         If _cfg.SpawnParameters.HasSpawnCallValue Then
            Fields.ClientID = _cfg.SpawnParameters.ClientID

         End If
      End If

      ' Setup search filter
      If Not _cfg.IsInitialised Then
         If _cfg.SpawnParameters.HasSpawnCallValue Then
            Fields.DBSearchTextFilterTextBox.Value = _cfg.SpawnParameters.DBSearchText

         End If
      End If

      ' Setup is order confirmed filter
      If Not _cfg.IsInitialised Then
         If Not _cfg.SpawnParameters.HasSpawnCallValue Then
            Fields.IsConfirmedOrderFilter = True
         End If
      End If

      ' Setup CLIENT filter
      ClientIDFilterSelector_SetDisplayValue()

      Finally
         WFSV.IsSuppressEvents = False
      End Try


      ' Enables or hides the filter button depending if at least one filter has been selected by the user
      If _cfg.DataBinder.Filters_IsValid Then
         ' This check runs after suppression ends; the button is enabled only when a client, order
         ' number or search text is set.
         Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      Else
         Fields.FilterPanelFilterButton.ControlPermissions.ModalPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
      End If
   End Sub

   ''' <summary>
   ''' Returns exactly what Filters_IsSelected returns, including its side effect on the validation
   ''' label.
   ''' </summary>
   Public Function Filters_IsValid() As Boolean
      Dim Fields As Fields = _cfg.Fields

      If Not Filters_IsSelected() Then Return False

      Return True
   End Function

   ''' <summary>
   ''' The confirmed-order flag is not checked here, so on its own it never makes the filters valid.
   ''' </summary>
   Public Function Filters_IsSelected() As Boolean
      Dim Fields As Fields = _cfg.Fields

      ' The caption is cleared first, so a true result always leaves the label empty and every
      ' call rewrites it.
      Fields.Filter_ValidationLabel.Caption = ""

      If Fields.ClientID IsNot Nothing Then Return True
      If Fields.OrderNoFilterTextBox.Value IsNot Nothing Then Return True
      If Fields.DBSearchTextFilterTextBox.Value IsNot Nothing Then Return True

      Fields.Filter_ValidationLabel.Caption = "Please select at least one filter"
      Return False
   End Function

   Public Sub ClientIDFilterSelector_SetDisplayValue()
      Dim Fields As Fields = _cfg.Fields

      If Fields.ClientID IsNot Nothing Then
         ' The client is looked up by ID to show its name; a failed lookup throws, while an
         ' unknown ID leaves the selector empty.
         Dim clientResult As MIRELIA.Common.DAL.Framework.CacheItem = APSV.DataLayer.Client_Search.Get(Nothing, Fields.ClientID)
         If Not clientResult.Success Then Throw New MIRELIA.Common.Structures.ScreenDataException(clientResult, False, False)
         Dim machine As DataTable = clientResult.Data
         If MIRELIA.Common.Helpers.GeneralHelpers.IsNotEmpty(machine) Then
            ' Only the first returned row supplies the name.
            Fields.ClientIDFilterSelector.Value = machine.Rows.Item(0).Field(Of String)(MIRELIA.Common.DAL.Silos.Client_Search.Fields.CLIENTNAME).ToString
         Else
            Fields.ClientIDFilterSelector.Value = Nothing
         End If
      Else
         Fields.ClientIDFilterSelector.Value = Nothing
      End If
   End Sub
End Class

End Namespace
