Imports CloudStreet.Reporting

Namespace Client.Details
''' <summary>
''' Binds the client details screen to its data: the main client fields, the contact grid, the
''' contact log grid and the contact log filter. All state lives on the Configuration passed in.
''' </summary>
Public Class DataBinder

    Private ReadOnly _cfg As Configuration          'Reference to the Configuration object for the current 

    ''' <summary>
    ''' Tracks edits to the main client fields only. Each grid keeps its own IsDirty, which
    ''' Refresh_ContactGrid and ContactGrid_Save read separately.
    ''' </summary>
    Public Property IsDirty As Boolean = False

#Region "Constructor(s)"
    ''' <summary>
    ''' Every call works through this configuration's Fields, so one binder serves exactly one
    ''' screen instance.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)

        'Save a reference to the configuration object for the current instance of this screen
        _cfg = configuration
        IsDirty = False

    End Sub

#End Region


#Region "Private Methods"

    ''' <summary>
    ''' Loads the single client row into SCREENDATA.CacheItem, or sets it to Nothing when there is
    ''' no ClientID. Every later read of that cache item must therefore be guarded by a ClientID
    ''' check.
    ''' </summary>
    Private Sub LoadScreenData()

        With _cfg.Fields
            'Grab Screen Data - should be optimised to the strict minimum required
            '   for screen control population.

            'MAIN
            If Not .ClientID Is Nothing Then
                ' A failed fetch is reported before the row count is checked. This ensures a
                ' failure is never mistaken for a missing row.
                Dim clientCacheItem As CacheItem = DataLayer.Client.Get(Nothing, .ClientID, Nothing, Nothing)
                If Not clientCacheItem.Success Then Throw New ScreenDataException(clientCacheItem, False, False)
                If Not clientCacheItem.IsSingleRow Then Throw New ScreenDataException(clientCacheItem, True, False)
                ' The one returned row must carry a ClientID. A null one is raised as a screen
                ' data exception, as a failed fetch is.
                If clientCacheItem.Data.Rows(0).Field(Of Integer?)(Silos.Client.Fields.CLIENTID) Is Nothing Then Throw New ScreenDataException(String.Format("{0} filtering results for 'ContactLog_ContactIDFilterComboBox': 'ClientID' is NULL", "An error occurred while"), False, True, Nothing, clientCacheItem.ParameterText)
                SCREENDATA.CacheItem = clientCacheItem
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With

    End Sub


#End Region


#Region "Public Methods"
    ''' <summary>
    ''' Fills every control from the loaded data with events suppressed. On first load it resets the
    ''' controls and takes ClientID from the spawn parameters. ScreenDataException from the data
    ''' calls is not caught here.
    ''' </summary>
    Public Sub RefreshControls()

        With _cfg.Fields
            'Disable Events while Populating Screen Controls
            WFSV.IsSuppressEvents = True
            Try

            ' On a later refresh this block is skipped. User-entered values on a new record then
            ' stay in place, because the ClientID-guarded reads below do not overwrite them.
            If Not _cfg.IsInitialised Then 'Set All Control INITIAL Values HERE if the data won't have been loaded in

                .ClientID = Nothing
                .InvoiceAddressID = Nothing
                .MainAddressID = Nothing

                .ApplicationCodeTextBox.Value = Nothing
                .BusinessCodeTextBox.Value = Nothing
                .ClientNameTextBox.Value = Nothing
                .ClientNotesTextBox.Value = Nothing
                .ClientReferenceNumberTextBox.Value = Nothing
                .InvoiceRegionNameTextBox.Value = Nothing
                .IsRepeatCustomerCheckBox.IsChecked = False
                .MainRegionNameTextBox.Value = Nothing
                .MaterialCodeTextBox.Value = Nothing
                .NatureOfBusinessTextBox.Value = Nothing
                .NumberOfEmployeesTextBox.Value = Nothing

             .RelationshipContactUIDComboBox.SelectedValue = Nothing


                .TelephoneNumberTextBox.Value = Nothing
                .VATNumberTextBox.Value = Nothing


                .InvoiceAddress1TextBox.Value = Nothing
                .InvoiceAddress2TextBox.Value = Nothing
                .InvoiceAddress3TextBox.Value = Nothing
                .InvoiceCountyTextBox.Value = Nothing
                .InvoicePostcodeTextBox.Value = Nothing
                .InvoiceTownTextBox.Value = Nothing
                .MainAddress1TextBox.Value = Nothing
                .MainAddress2TextBox.Value = Nothing
                .MainAddress3TextBox.Value = Nothing
                .MainCountyTextBox.Value = Nothing
                .MainPostcodeTextBox.Value = Nothing
                .MainTownTextBox.Value = Nothing

                ' Assigned after the reset above, which cleared ClientID. LoadScreenData reads it
                ' next.
                .ClientID = _cfg.SpawnParameters.ClientID 'Link screen to selected Document

            End If

            ' A new client (ClientID Nothing) loads no row, and SCREENDATA.CacheItem ends up
            ' Nothing.
            LoadScreenData()

            ' Events are re-enabled even when aborting, so suppression is not left on for the rest
            ' of the screen.
            If _cfg.IsAbortAndClose Then
                'Data Error has occurred and warning has already been given to user
                'close screen quietly
                WFSV.IsSuppressEvents = False

            Else
                'Proceed to load Screen Data

                If Not .ClientID Is Nothing Then .InvoiceAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.INVOICEADDRESSID, True)
                ' Each read below is guarded because SCREENDATA.CacheItem is Nothing when there is
                ' no ClientID.
                If Not .ClientID Is Nothing Then .MainAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.MAINADDRESSID, True)

                'MAIN
                If Not .ClientID Is Nothing Then .ApplicationCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.APPLICATIONCODE, True)
                If Not .ClientID Is Nothing Then .BusinessCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.BUSINESSCODE, True)
                If Not .ClientID Is Nothing Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.CLIENTNAME, True)
                If Not .ClientID Is Nothing Then .ClientNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.CLIENTNOTES, True)
                If Not .ClientID Is Nothing Then .ClientReferenceNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.CLIENTREFERENCENUMBER, True)
                If Not .ClientID Is Nothing Then .InvoiceRegionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.INVOICEREGIONNAME, True)
                If Not .ClientID Is Nothing Then .IsRepeatCustomerCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Client.Fields.ISREPEATCUSTOMER, True)
                ' For a new record the checkbox is forced False only on first load. On a refresh
                ' it keeps whatever the user set.
                If .ClientID Is Nothing Then
                    'leave screen defaults where no records exist for a new record
                    If Not _cfg.IsInitialised Then .IsRepeatCustomerCheckBox.IsChecked = False
                End If
                If Not .ClientID Is Nothing Then .MainRegionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.MAINREGIONNAME, True)
                If Not .ClientID Is Nothing Then .MaterialCodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.MATERIALCODE, True)
                If Not .ClientID Is Nothing Then .NatureOfBusinessTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.NATUREOFBUSINESS, True)
                ' Read as Integer? so an empty employee count stays Nothing rather than becoming
                ' 0.
                If Not .ClientID Is Nothing Then .NumberOfEmployeesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.NUMBEROFEMPLOYEES, True)

                'Populate cacheitem
                SCREENDATA.RelationshipContactUIDComboBox_CACHEITEM = DataLayer.DBUser_SimpleList.Get(.ClientID Is Nothing, False, True)
                'Throw exception on error
                If Not SCREENDATA.RelationshipContactUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.RelationshipContactUIDComboBox_CACHEITEM, False, False)
                'Initialise and Reload Control
                .RelationshipContactUIDComboBox.Initialize(SCREENDATA.RelationshipContactUIDComboBox_CACHEITEM.Data,
             Silos.DBUser_SimpleList.Fields.DBUSERID, Silos.DBUser_SimpleList.Fields.DISPLAYNAME)

                'Set Control Value
                If Not .ClientID Is Nothing Then .RelationshipContactUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Client.Fields.RELATIONSHIPCONTACTUID, True)

                If Not .ClientID Is Nothing Then .TelephoneNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.TELEPHONENUMBER, True)
                If Not .ClientID Is Nothing Then .VATNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.VATNUMBER, True)


                If Not .ClientID Is Nothing Then .InvoiceAddress1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.INVOICEADDRESS1, True)
                ' This runs only without a ClientID, when an address ID has been set since first
                ' load. First load clears both address IDs, and they are only read back from an
                ' existing client, so this path cannot run on first load. Each line fetches the
                ' address again for its own field.
                If .ClientID Is Nothing AndAlso Not .InvoiceAddressID Is Nothing Then .InvoiceAddress1TextBox.Value = CType(DataLayer.Address.Get(.InvoiceAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1, True)
                If Not .ClientID Is Nothing Then .InvoiceAddress2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.INVOICEADDRESS2, True)
                If .ClientID Is Nothing AndAlso Not .InvoiceAddressID Is Nothing Then .InvoiceAddress2TextBox.Value = CType(DataLayer.Address.Get(.InvoiceAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2, True)
                If Not .ClientID Is Nothing Then .InvoiceAddress3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.INVOICEADDRESS3, True)
                If .ClientID Is Nothing AndAlso Not .InvoiceAddressID Is Nothing Then .InvoiceAddress3TextBox.Value = CType(DataLayer.Address.Get(.InvoiceAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3, True)
                If Not .ClientID Is Nothing Then .InvoiceCountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.INVOICECOUNTY, True)
                If .ClientID Is Nothing AndAlso Not .InvoiceAddressID Is Nothing Then .InvoiceCountyTextBox.Value = CType(DataLayer.Address.Get(.InvoiceAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.COUNTY, True)
                If Not .ClientID Is Nothing Then .InvoicePostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.INVOICEPOSTCODE, True)
                If .ClientID Is Nothing AndAlso Not .InvoiceAddressID Is Nothing Then .InvoicePostcodeTextBox.Value = CType(DataLayer.Address.Get(.InvoiceAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE, True)
                If Not .ClientID Is Nothing Then .InvoiceTownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.INVOICETOWN, True)
                If .ClientID Is Nothing AndAlso Not .InvoiceAddressID Is Nothing Then .InvoiceTownTextBox.Value = CType(DataLayer.Address.Get(.InvoiceAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.TOWN, True)
                If Not .ClientID Is Nothing Then .MainAddress1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.MAINADDRESS1, True)
                ' The main address follows the same rule as the invoice address above, using
                ' MainAddressID.
                If .ClientID Is Nothing AndAlso Not .MainAddressID Is Nothing Then .MainAddress1TextBox.Value = CType(DataLayer.Address.Get(.MainAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1, True)
                If Not .ClientID Is Nothing Then .MainAddress2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.MAINADDRESS2, True)
                If .ClientID Is Nothing AndAlso Not .MainAddressID Is Nothing Then .MainAddress2TextBox.Value = CType(DataLayer.Address.Get(.MainAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2, True)
                If Not .ClientID Is Nothing Then .MainAddress3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.MAINADDRESS3, True)
                If .ClientID Is Nothing AndAlso Not .MainAddressID Is Nothing Then .MainAddress3TextBox.Value = CType(DataLayer.Address.Get(.MainAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3, True)
                If Not .ClientID Is Nothing Then .MainCountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.MAINCOUNTY, True)
                If .ClientID Is Nothing AndAlso Not .MainAddressID Is Nothing Then .MainCountyTextBox.Value = CType(DataLayer.Address.Get(.MainAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.COUNTY, True)
                If Not .ClientID Is Nothing Then .MainPostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.MAINPOSTCODE, True)
                If .ClientID Is Nothing AndAlso Not .MainAddressID Is Nothing Then .MainPostcodeTextBox.Value = CType(DataLayer.Address.Get(.MainAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE, True)
                If Not .ClientID Is Nothing Then .MainTownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Client.Fields.MAINTOWN, True)
                If .ClientID Is Nothing AndAlso Not .MainAddressID Is Nothing Then .MainTownTextBox.Value = CType(DataLayer.Address.Get(.MainAddressID), CacheItem).GetSingleValue(Of String)(Silos.Address.Fields.TOWN, True)

                'Enable Events now population of screen complete
                WFSV.IsSuppressEvents = False

                'Flags control dirtyness reset to state after load
                Me.IsDirty = False

            End If
            Finally
                WFSV.IsSuppressEvents = False
            End Try

        End With

    End Sub

    Public Sub SetControlInitialValues()

        'No code here. Setting controls to Nothing will prevent code from executing
        'ONLY add code here which is absolutely necessary to initialised some controls

    End Sub
#Region "Grid - ContactGrid"


    ''' <summary>
    ''' Rebuilds the contact grid for the current client. Any rows that failed to save last time are
    ''' merged back in so the user can see and fix them. Without a ClientID the grid is hidden.
    ''' </summary>
    Public Sub Refresh_ContactGrid()

        With _cfg.Fields

            If Not .ClientID Is Nothing Then

                'Add missing IDs to the cacheitem - by default the PK(s) are added to the cacheitem by the query,
                '   any other ID used WILL need to be added manually to ensure it's requeried for
                ContactGrid_DATA.CacheItem = DataLayer.Contact.Get(.ClientID, Nothing, False, Nothing)

                If Not ContactGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ContactGrid_DATA.CacheItem, False, False)

                'Enable all Permissions
                .ContactGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                ' The extra columns give fresh rows these states: valid, not deleted, unchanged,
                ' no error, and empty error text.
                Dim DT As DataTable = ContactGrid_DATA.CacheItem.Data

                'Add Boiler Plate Columns
                DT.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                DT.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'Merge Any ErrorData Already Present
                If .ContactGrid.ErrorData IsNot Nothing Then

                    Dim errorList As New List(Of String)

                    ' ErrorData holds copies of rows that failed in ContactGrid_Save. Each copy is
                    ' matched to the reloaded data by ContactID.
                    For Each changedRow As DataRow In .ContactGrid.ErrorData.Rows

                        Dim rowError As String

                        ' A row with no ContactID cannot be matched, so it is put back as a new
                        ' row instead.
                        Dim columnValue As Integer? = changedRow.Field(Of Integer?)(Fields.ContactGrid_Columns.ContactID.ColumnName)

                        If columnValue IsNot Nothing Then


                            Dim foundRows = (From row As DataRow In DT.Rows Where row.Field(Of Integer?)(Fields.ContactGrid_Columns.ContactID.ColumnName) = columnValue Select row)

                            'Add as existing row
                            If Not foundRows.Any Then
                                'Original row is no longer there - report it
                                rowError = changedRow.Field(Of String)(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' This reports the ContactID and the stored error text from its
                                ' first "*" onward. The row itself cannot be shown because it is
                                ' no longer in the reloaded data.
                                errorList.Add(String.Format("{0}: {1}{2}{3}", Fields.ContactGrid_Columns.ContactID.ColumnName, columnValue, vbCrLf, If(rowError?.Contains("*"), rowError.Substring(rowError.IndexOf("*")) & vbCrLf, "")))
                            Else
                                'row still exists - overwrite it in the clitent table
                                DT.Rows(DT.Rows.IndexOf(foundRows(0))).ItemArray = changedRow.ItemArray

                            End If

                        Else


                            'Add as a new row
                            Dim newRow As DataRow = DT.NewRow
                            ' ItemArray is copied by position. This relies on ErrorData having the
                            ' same column order as DT, which holds because ErrorData is cloned
                            ' from the grid's data.
                            newRow.ItemArray = changedRow.ItemArray
                            ' Inserted at index 0, so unsaved rows appear at the top of the grid.
                            DT.Rows.InsertAt(newRow, 0)

                        End If


                    Next

                    'Report all errors that couldn't be merged back as they failed to load
                    If errorList.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorList.ToArray)), False)


                    'Disable the error link
                    If .ContactGrid.ErrorData.Rows.Count > errorList.Count Then
                        ' The error button stays visible when at least one error row made it back
                        ' onto the grid. For example, 3 error rows with 1 unmatched gives 3 > 1,
                        ' so ReadOnly. 2 error rows with 2 unmatched hides it.
                        Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                    Else
                        Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                    End If
                    ' Marked dirty so the merged rows are sent again on the next ContactGrid_Save,
                    ' which skips a grid that is not dirty.
                    .ContactGrid.IsDirty = True

                Else

                    'Disable the error link
                    Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled

                    ' Freshly loaded data has nothing to save, so a later save skips the grid.
                    .ContactGrid.IsDirty = False

                End If

                'Clear errordata table
                .ContactGrid.ErrorData = Nothing

                'Refresh the grid with the new table
                .ContactGrid.RefreshGrid(DT, Nothing)


                ' Shown only once a client exists, since contacts are loaded by ClientID.
                .ContactGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled


            Else
                .ContactGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
            End If
            ' Applied on both paths so the Enabled or Disabled setting above takes effect.
            .ContactGrid.ControlPermissions.ApplyPermissionType()

        End With

    End Sub


#End Region
#Region "Grid - ContactLogGrid"


    ''' <summary>
    ''' Same pattern as Refresh_ContactGrid, keyed on ContactLogID. Rows are also filtered by the
    ''' contact selected in ContactLog_ContactIDFilterComboBox. A new filter selection only takes
    ''' effect after this runs again.
    ''' </summary>
    Public Sub Refresh_ContactLogGrid()

        With _cfg.Fields

            If Not .ClientID Is Nothing Then

                'Add missing IDs to the cacheitem - by default the PK(s) are added to the cacheitem by the query,
                '   any other ID used WILL need to be added manually to ensure it's requeried for
                ContactLogGrid_DATA.CacheItem = DataLayer.ContactLog.Get(.ClientID, .ContactLog_ContactIDFilterComboBox.SelectedValue, Nothing, Nothing)

                If Not ContactLogGrid_DATA.CacheItem.Success Then Throw New ScreenDataException(ContactLogGrid_DATA.CacheItem, False, False)

                'Enable all Permissions
                .ContactLogGrid.ControlPermissions.RuntimePermissionType = PermissionType.Enabled

                Dim DT As DataTable = ContactLogGrid_DATA.CacheItem.Data

                'Add Boiler Plate Columns
                DT.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
                DT.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
                DT.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

                'Merge Any ErrorData Already Present
                If .ContactLogGrid.ErrorData IsNot Nothing Then

                    Dim errorList As New List(Of String)

                    For Each changedRow As DataRow In .ContactLogGrid.ErrorData.Rows

                        Dim rowError As String

                        Dim columnValue As Integer? = changedRow.Field(Of Integer?)(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName)

                        ' A row without a ContactLogID cannot be matched and is put back at the
                        ' top as a new row.
                        If columnValue IsNot Nothing Then


                            Dim foundRows = (From row As DataRow In DT.Rows Where row.Field(Of Integer?)(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName) = columnValue Select row)

                            'Add as existing row
                            If Not foundRows.Any Then
                                'Original row is no longer there - report it
                                rowError = changedRow.Field(Of String)(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                                ' This reports the ContactLogID and the stored error text from its
                                ' first "*" onward.
                                errorList.Add(String.Format("{0}: {1}{2}{3}", Fields.ContactLogGrid_Columns.ContactLogID.ColumnName, columnValue, vbCrLf, If(rowError?.Contains("*"), rowError.Substring(rowError.IndexOf("*")) & vbCrLf, "")))
                            Else
                                'row still exists - overwrite it in the clitent table
                                DT.Rows(DT.Rows.IndexOf(foundRows(0))).ItemArray = changedRow.ItemArray

                            End If

                        Else


                            'Add as a new row
                            Dim newRow As DataRow = DT.NewRow
                            newRow.ItemArray = changedRow.ItemArray
                            DT.Rows.InsertAt(newRow, 0)

                        End If


                    Next

                    'Report all errors that couldn't be merged back as they failed to load
                    If errorList.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbCrLf & vbCrLf, vbCrLf & vbCrLf, String.Join(vbCrLf, errorList.ToArray)), False)


                    'Disable the error link
                    If .ContactLogGrid.ErrorData.Rows.Count > errorList.Count Then
                        ' Visible only when some error rows were merged back onto the grid, using
                        ' the same rule as the contact grid.
                        Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.ReadOnly
                    Else
                        Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
                    End If
                    ' Kept dirty so merged rows are saved again.
                    .ContactLogGrid.IsDirty = True

                Else

                    'Disable the error link
                    Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled

                    .ContactLogGrid.IsDirty = False

                End If

                'Clear errordata table
                .ContactLogGrid.ErrorData = Nothing

                'Refresh the grid with the new table
                .ContactLogGrid.RefreshGrid(DT, Nothing)


                .ContactLogGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Enabled


            Else
                .ContactLogGrid.ControlPermissions.DesignPermissionType = Security.PermissionType.Disabled
            End If
            ' Applied on both paths so the Enabled or Disabled setting takes effect.
            .ContactLogGrid.ControlPermissions.ApplyPermissionType()

        End With

    End Sub


#End Region
#Region "Tab - ContactLogTab"


    ''' <summary>
    ''' Loads the contacts for this client into the contact log filter. Any failure is turned into
    ''' an abort-and-close rather than propagated, and the Finally block reports it to MainForm.
    ''' </summary>
    Public Sub RefreshTabFilters_ContactLogTab()

        Try

            With _cfg.Fields

                TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM = DataLayer.Contact_SimpleList.Get(.ClientID,
                    False, Nothing)

                If Not TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM.Success Then Throw New ScreenDataException(TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM, False, False)

                ' Events are suppressed while the list is bound, as during screen population.
                WFSV.IsSuppressEvents = True


                .ContactLog_ContactIDFilterComboBox.Initialize(TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM.Data,
                    Silos.Contact_SimpleList.Fields.CONTACTID,
                    Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)


                WFSV.IsSuppressEvents = False

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex.ErrorType, ex.Message, Nothing, ex.ParameterText, ex.UserErrorMessage, Nothing)
        Catch ex As Exception
            ' Any other exception is recorded as the screen not being initialised.
            _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, Nothing, ex, Nothing, Nothing, Nothing)
        Finally
            ' This runs on every exit path. It also reports an abort already flagged before this
            ' method ran.
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg, Nothing)
        End Try

    End Sub


    ''' <summary>
    ''' The contact log filter has no validation rules, so the result is always True.
    ''' </summary>
    Public Function ContactLogTabFilters_IsValid() As Boolean

        With _cfg.Fields

            Return True

        End With

    End Function


#End Region

    ''' <summary>
    ''' Nothing for a new client until a name has been entered.
    ''' </summary>
    Public Function GetScreenSubTitle() As String

        Return _cfg.Fields.ClientNameTextBox.Value

    End Function


#End Region


#Region "Functions (Business Logic)"


    ''' <summary>
    ''' Returns False and shows every message at once when any rule fails. No save should follow a
    ''' False result.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        'Place validation and other Business Logic Code Here
        'Working: Return True if no errors, return False if validation errors occur

        With _cfg.Fields


            ' Only the lower bound is checked, and an empty count is allowed. For example, with
            ' MinValue 1 a value of 0 adds "* Number of Employees is less than the minimum value
            ' (1)".
            Dim errorList As New List(Of String)

            'Number of Employees minimum validation
            If Not .NumberOfEmployeesTextBox.Value Is Nothing AndAlso .NumberOfEmployeesTextBox.Value < .NumberOfEmployeesTextBox.MinValue Then errorList.Add(String.Format("* Number of Employees is less than the minimum value ({0})", .NumberOfEmployeesTextBox.MinValue))

            'Report all validation errors
            If errorList.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errorList), False)

            Return errorList.Count = 0

        End With

    End Function

    ''' <summary>
    ''' One call inserts or updates. ClientID is passed as it stands, so Nothing on a new client.
    ''' </summary>
    Public Function Main_Save() As Boolean

        With _cfg.Fields

            'Execute Save (Insert or Update)
            Dim result As ProcResult = DataLayer.Client.Save(.ApplicationCodeTextBox.Value, .BusinessCodeTextBox.Value, .ClientID, .ClientNameTextBox.Value, .ClientNotesTextBox.Value, .InvoiceAddressID, .IsRepeatCustomerCheckBox.IsChecked, .MainAddressID, .MaterialCodeTextBox.Value, .NatureOfBusinessTextBox.Value, .NumberOfEmployeesTextBox.Value, .RelationshipContactUIDComboBox.SelectedValue, .TelephoneNumberTextBox.Value, .VATNumberTextBox.Value)

            ' On success ClientID takes the returned value. Grid saves and refreshes that follow
            ' then use the new client's ID.
            If result.Success Then
                'On Success - Update all required IDs for new record (back propogation).
                '  Set to IsDirty false to ensure no further save attempts take place.

                'MAIN
                If True Then .ClientID = result.ReturnValue
                Me.IsDirty = False

            Else
                'Log any errors which occurred whilst the save was actually executing
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                'Show the error message to the user
                CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

            End If

            'Turns Save Operation FLAG to TRUE if Row Version error detected
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation

            ' HasRowVersionValidation, set just above, is written on success as well as failure. A
            ' flag left from an earlier attempt is therefore replaced on each save.
            Return result.Success

        End With

    End Function


#End Region


#Region "Functions (Grid Save - ContactGrid)"


    ''' <summary>
    ''' Saves only rows whose change flag is True and which are not marked deleted. Deleted rows are
    ''' never sent from here.
    ''' </summary>
    Public Function ContactGrid_Save() As Boolean

        Try

            With _cfg.Fields

                'Only update the grid if there has actually been a change to it
                If .ContactGrid.IsDirty Then

                    'Set Initial Counts
                    .ContactGrid.ResetCounts()

                    'Uses .NET Native Data Context to update Grid Datatable based on the change recorded flag

                    '   This is a wrapper to ensure a save is ONLY called where actual changes have occured
                    '   This statement should simply cycle throug only those records which have actually been marked as changed 
                    '   (i.e. Insert, Update OR Delete)

                    For Each changedRow As DataRow In From row In .ContactGrid.Data Where row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName) And Not row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName) Select row


                        'Execute Save (Insert or Update)
                        Dim result As ProcResult = DataLayer.Contact.Save(changedRow.Field(Of Integer?)(Silos.Contact.Fields.CLIENTID), changedRow.Field(Of Integer?)(Silos.Contact.Fields.CONTACTID), changedRow.Field(Of String)(Silos.Contact.Fields.DEPARTMENT), changedRow.Field(Of String)(Silos.Contact.Fields.EMAILADDRESS), changedRow.Field(Of String)(Silos.Contact.Fields.FAXNO), changedRow.Field(Of String)(Silos.Contact.Fields.FIRSTNAME), changedRow.Field(Of String)(Silos.Contact.Fields.HOMEPHONE), changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISACTIVE).GetValueOrDefault(), changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISINSTALLATIONCONTACT).GetValueOrDefault(), changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISINVOICECONTACT).GetValueOrDefault(), changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISKEYCONTACT).GetValueOrDefault(), changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISSALESCONTACT).GetValueOrDefault(), changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISTECHNICALCONTACT).GetValueOrDefault(), changedRow.Field(Of String)(Silos.Contact.Fields.LASTNAME), changedRow.Field(Of String)(Silos.Contact.Fields.MOBILEPHONE), changedRow.Field(Of String)(Silos.Contact.Fields.NOTES), changedRow.Field(Of String)(Silos.Contact.Fields.OFFICEPHONE), changedRow.Field(Of String)(Silos.Contact.Fields.POSITION), changedRow.Field(Of Integer?)(Silos.Contact.Fields.SUPPLIERID), changedRow.Field(Of Integer?)(Silos.Contact.Fields.TITLEID))

                        If result.Success Then
                            ' Counts were reset before the loop, so they cover only this pass.
                            .ContactGrid.SuccessCount += 1
                        Else

                            'Log any errors which occurred whilst the save was actually executing
                            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

                            ' The error text and flag are stored on the grid row so the user sees
                            ' why that row failed.
                            changedRow.SetField(Of String)(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage(Nothing, Nothing))
                            changedRow.SetField(Of Boolean)(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)

                            'Build up the error Data table
                            If .ContactGrid.ErrorData Is Nothing Then .ContactGrid.ErrorData = .ContactGrid.Data.Clone
                            ' ErrorData is cloned from the grid's data on the first failure, so it
                            ' has the same columns. The copies made here are what
                            ' Refresh_ContactGrid merges back after reload.
                            .ContactGrid.ErrorData.ImportRow(changedRow)

                            .ContactGrid.ErrorCount += 1

                        End If
                        
                    Next
                End If

                ' Returned even when the grid was not dirty and nothing was saved.
                Return .ContactGrid.IsSuccess

            End With

        Finally

        End Try


    End Function


#End Region

    ''' <summary>
    ''' Deletes the current client by ClientID. On failure, only non-validation errors are logged,
    ''' but the user is shown the message in both cases.
    ''' </summary>
    Public Function Delete() As Boolean
        'Execute Delete

        Dim result As ProcResult = DataLayer.Client.Delete(_cfg.Fields.ClientID)

        If result.Success Then
            Return True

        Else
            'Log any errors which occurred whilst the save was actually executing
            If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)

            'Show the error message to the user
            CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)

            Return False

        End If

    End Function

End Class
End Namespace
