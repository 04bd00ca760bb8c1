' Moves one supplier between the data layer and the supplier detail screen's controls, and saves
' or deletes it. RefreshControls clears the fields on first use, calls LoadScreenData to cache the
' supplier row in SCREENDATA, then copies its values into the text boxes with the event-suppress
' flag raised. The two grid refresh methods fetch rows, add five bookkeeping columns, merge in any
' rows that an earlier failed save left in the grid's ErrorData, and bind the result.
' ContactGrid_Save writes changed rows and copies each failure into ErrorData, which the next
' Refresh_ContactGrid merges back onto the grid. Main_Save and Delete call the supplier data layer
' and show its user error message when the call fails.
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Helpers
Imports SETTINGS = CloudStreet.WinForms.Settings.WFSV

Namespace Supplier.Details

  Public Class DataBinder

    ''' <summary>
    ''' Screen state shared with the caller; every method reads and writes the controls and ids
    ''' through _cfg.Fields.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Cleared by the constructor, at the end of RefreshControls and after a successful Main_Save;
    ''' nothing in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False

    Public Sub New(ByVal configuration As Configuration)

      _cfg = configuration

      Me.IsDirty = False

    End Sub

    ''' <summary>
    ''' Sets SCREENDATA.CacheItem to Nothing when there is no SupplierID (a new supplier), otherwise
    ''' to the fetched supplier row. The exceptions are not caught here; RefreshControls has no
    ''' Catch either, so they pass up to its caller.
    ''' </summary>
    Private Sub LoadScreenData()
      With _cfg.Fields

        If .SupplierID Is Nothing Then   'Loaded from the Flexi-List
          SCREENDATA.CacheItem = Nothing
        Else 'Loaded from the parent Data-Row
          Dim cacheItem = APSV.DataLayer.Supplier.Get(.SupplierID)
          ' The checks run in order: a failed fetch first, then a row count other than one, then a
          ' null SupplierID. Because IsSingleRow has passed, Rows(0) exists when the third test
          ' reads it.
          If Not cacheItem.Success Then
            Throw New Structures.ScreenDataException(cacheItem, False)
          ElseIf Not cacheItem.IsSingleRow Then
            Throw New Structures.ScreenDataException(cacheItem, True, False)
          ElseIf cacheItem.Data.Rows(0).Field(Of Integer?)(Silos.Supplier.Fields.SUPPLIERID).HasValue = False Then
            Throw New Structures.ScreenDataException(String.Format("{0} filtering results for '{1}': {2}", "An error occurred while", "ContactLog_ContactIDFilterComboBox", "'SupplierID' is NULL"), False, True, ParameterText:=cacheItem.ParameterText)
          End If
          ' Only a result that passed all three checks is cached, so the reads in RefreshControls
          ' can assume exactly one row.
          SCREENDATA.CacheItem = cacheItem
        End If

      End With
    End Sub

    ''' <summary>
    ''' Runs in three stages: reset on first use, load, then copy values into the controls. Every
    ''' .Value assignment happens with SETTINGS.IsSuppressEvents set, and the Finally clears the
    ''' flag again even when LoadScreenData throws.
    ''' </summary>
    Public Sub RefreshControls() 'Loads the main screen values

      With _cfg.Fields

        ' Raised before the first control is touched, so the clearing below is covered as well as
        ' the loading.
        SETTINGS.IsSuppressEvents = True
        Try

        ' The reset runs only while the configuration is not initialised; later calls keep the
        ' current ids and reload over the existing values.
        If Not _cfg.IsInitialised Then
          'Initialise the control default values
          .InvoiceAddressID = Nothing
          .MainAddressID = Nothing
          .SupplierID = Nothing
          .InvoiceRegionNameTextBox.Value = Nothing
          .MainRegionNameTextBox.Value = Nothing
          .SupplierNameTextBox.Value = Nothing
          .SupplierNotesTextBox.Value = Nothing
          .SupplierReferenceNumberTextBox.Value = Nothing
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

          ' SupplierID comes from the spawn parameters only on the first refresh. Afterwards the
          ' value set by Main_Save is kept, so a newly saved supplier reloads by its new id.
          .SupplierID = _cfg.SpawnParameters.SupplierID
        End If

        'Load the table values into the controls
        LoadScreenData()

        ' Leaving here skips the IsDirty reset at the end; the Finally also runs on this exit.
        If _cfg.IsAbortAndClose Then
          SETTINGS.IsSuppressEvents = False
          Exit Sub
        End If

        ' Load the control values from the LoadScreenData() - Main Table
        If .SupplierID IsNot Nothing Then
          ' Every read from the cache is guarded by SupplierID because CacheItem is Nothing when
          ' it is missing. The two address ids are read first because the address branches below
          ' depend on them.
          .InvoiceAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Supplier.Fields.INVOICEADDRESSID, True)
        End If
        If .SupplierID IsNot Nothing Then
          .MainAddressID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Supplier.Fields.MAINADDRESSID, True)
        End If
        If .SupplierID IsNot Nothing Then
          .InvoiceRegionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.INVOICEREGIONNAME, True)
        End If
        If .SupplierID IsNot Nothing Then
          .MainRegionNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.MAINREGIONNAME, True)
        End If
        If .SupplierID IsNot Nothing Then
          .SupplierNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.SUPPLIERNAME, True)
        End If
        If .SupplierID IsNot Nothing Then
          .SupplierNotesTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.SUPPLIERNOTES, True)
        End If
        If .SupplierID IsNot Nothing Then
          .SupplierReferenceNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.SUPPLIERREFERENCENUMBER, True)
        End If
        If .SupplierID IsNot Nothing Then
          .TelephoneNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.TELEPHONENUMBER, True)
        End If
        If .SupplierID IsNot Nothing Then
          .VATNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.VATNUMBER, True)
        End If
        If .SupplierID IsNot Nothing Then
          .InvoiceAddress1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.INVOICEADDRESS1, True)
        Else
          ' With no SupplierID the text comes from the address table instead, keyed by
          ' InvoiceAddressID. Each field calls Address.Get separately, so when SupplierID is
          ' Nothing and InvoiceAddressID is 5, six fetches of address 5 fill the six invoice
          ' boxes.
          If .InvoiceAddressID IsNot Nothing Then
            .InvoiceAddress1TextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .InvoiceAddress2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.INVOICEADDRESS2, True)
        Else
          If .InvoiceAddressID IsNot Nothing Then
            .InvoiceAddress2TextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .InvoiceAddress3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.INVOICEADDRESS3, True)
        Else
          If .InvoiceAddressID IsNot Nothing Then
            .InvoiceAddress3TextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .InvoiceCountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.INVOICECOUNTY, True)
        Else
          If .InvoiceAddressID IsNot Nothing Then
            .InvoiceCountyTextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.COUNTY, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .InvoicePostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.INVOICEPOSTCODE, True)
        Else
          If .InvoiceAddressID IsNot Nothing Then
            .InvoicePostcodeTextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .InvoiceTownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.INVOICETOWN, True)
        Else
          If .InvoiceAddressID IsNot Nothing Then
            .InvoiceTownTextBox.Value = APSV.DataLayer.Address.Get(.InvoiceAddressID).GetSingleValue(Of String)(Silos.Address.Fields.TOWN, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .MainAddress1TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.MAINADDRESS1, True)
        Else
          ' Same fallback for the main address, keyed by MainAddressID; it makes another six
          ' Address.Get calls when that id is set.
          If .MainAddressID IsNot Nothing Then
            .MainAddress1TextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS1, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .MainAddress2TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.MAINADDRESS2, True)
        Else
          If .MainAddressID IsNot Nothing Then
            .MainAddress2TextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS2, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .MainAddress3TextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.MAINADDRESS3, True)
        Else
          If .MainAddressID IsNot Nothing Then
            .MainAddress3TextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.ADDRESS3, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .MainCountyTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.MAINCOUNTY, True)
        Else
          If .MainAddressID IsNot Nothing Then
            .MainCountyTextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.COUNTY, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .MainPostcodeTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.MAINPOSTCODE, True)
        Else
          If .MainAddressID IsNot Nothing Then
            .MainPostcodeTextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.POSTCODE, True)
          End If
        End If
        If .SupplierID IsNot Nothing Then
          .MainTownTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Supplier.Fields.MAINTOWN, True)
        Else
          If .MainAddressID IsNot Nothing Then
            .MainTownTextBox.Value = APSV.DataLayer.Address.Get(.MainAddressID).GetSingleValue(Of String)(Silos.Address.Fields.TOWN, True)
          End If
        End If

        Finally
          SETTINGS.IsSuppressEvents = False
        End Try

        ' Cleared after loading so that the values written above are not counted as user edits.
        Me.IsDirty = False

      End With

    End Sub

    ''' <summary>
    ''' Has no body; calling it leaves the screen unchanged.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

    ''' <summary>
    ''' Loads the supplier's contacts into ContactGrid, or disables the grid when there is no
    ''' supplier yet. ApplyPermissionType runs at the end in both cases, so the permission values
    ''' set on either branch take effect.
    ''' </summary>
    Public Sub Refresh_ContactGrid()

      With _cfg.Fields

        ' A supplier that has not been saved has no id to filter contacts by, so the grid is only
        ' disabled.
        If .SupplierID IsNot Nothing Then

          ContactGrid_DATA.CacheItem = APSV.DataLayer.Contact.Get(Nothing, Nothing, False, .SupplierID)

          If Not ContactGrid_DATA.CacheItem.Success Then
            Throw New Structures.ScreenDataException(ContactGrid_DATA.CacheItem, False)
          End If

          ' Runtime Enabled is set before the data is bound. Design Enabled is set after, and
          ' ApplyPermissionType runs on both branches.
          .ContactGrid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

          ' The five columns are added to the fetched table itself. Their defaults describe a row
          ' that is valid, not deleted, unchanged and without error, which is the state of freshly
          ' loaded data.
          Dim gridData As DataTable = ContactGrid_DATA.CacheItem.Data

          'Add extra bound columns
          gridData.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          gridData.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          'Update the main grid data with the ErrorDataSet values

          If .ContactGrid.ErrorData IsNot Nothing Then

            Dim unlinkedErrorRows As New List(Of String)

            For Each dr As DataRow In .ContactGrid.ErrorData.Rows

              ' An error row with a ContactID was an existing contact that failed to save. One
              ' without an id was a new row that never reached the database.
              Dim errorRowContactID As Integer? = dr.Field(Of Integer?)(Fields.ContactGrid_Columns.ContactID.ColumnName)
              If errorRowContactID IsNot Nothing Then

                Dim matchedRows = From row As DataRow In gridData.Rows
                                  Where row.Field(Of Integer?)(Fields.ContactGrid_Columns.ContactID.ColumnName) = errorRowContactID
                                  Select row
                ' The match is by ContactID against the freshly fetched data, so a contact removed
                ' since the failed save finds nothing here.
                If matchedRows.Any = False Then
                  'No match found (the grid row has been deleted by another user while the Form was active, and hence removed from the grid)
                  Dim errorText As String = dr.Field(Of String)(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Only the text from the first '*' onward is listed (nothing where it has
                  ' none). Rows that fail to match are counted here and so
                  ' never reach the grid.
                  unlinkedErrorRows.Add(String.Format("{0}: {1}{2}{3}", Fields.ContactGrid_Columns.ContactID.ColumnName, errorRowContactID, vbNewLine, If(errorText?.Contains("*"), errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")))
                Else
                  ' Copying ItemArray by position relies on ErrorData having the same columns in
                  ' the same order as gridData. ContactGrid_Save builds ErrorData from the grid's
                  ' own data, which already carried the five added columns. Only the first match
                  ' is overwritten.
                  gridData.Rows(gridData.Rows.IndexOf(matchedRows(0))).ItemArray = dr.ItemArray
                End If
              Else
                'New Row (no PK)
                Dim newRow As DataRow = gridData.NewRow
                newRow.ItemArray = dr.ItemArray
                ' Unsaved new rows go to the top. With two new error rows A then B, B is inserted
                ' last and ends up above A.
                gridData.Rows.InsertAt(newRow, 0)
              End If

            Next

            If unlinkedErrorRows.Count > 0 Then
              ' Lists each unlinked row as its id line followed by its starred text. For example,
              ' error text "Save failed *Name required" on contact 42 gives "ContactID: 42" and
              ' then "*Name required".
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, unlinkedErrorRows.ToArray)))
            End If

            ' The error button column is shown only if at least one error row was placed on the
            ' grid. For example, 3 error rows with 1 unlinked gives ReadOnly, and 3 with 3
            ' unlinked gives Disabled. New rows are never unlinked, so any of them keeps the column
            ' visible.
            If .ContactGrid.ErrorData.Rows.Count > unlinkedErrorRows.Count Then
              Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            Else
              Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If

            ' Marked dirty because the merged rows still hold unsaved edits; ContactGrid_Save only
            ' loops over rows while IsDirty is True.
            .ContactGrid.IsDirty = True

          Else

            Fields.ContactGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

            ' Fresh data with nothing merged has no pending edits.
            .ContactGrid.IsDirty = False

          End If

          'Clear the ErrorData (after it has been addressed)
          .ContactGrid.ErrorData = Nothing

          ' ErrorData was cleared just before binding, so a second refresh shows plain fetched
          ' data and does not merge the same errors again.
          .ContactGrid.RefreshGrid(gridData, Nothing)

          ' Enabled only after the data is bound, as the comment above on permission order notes.
          .ContactGrid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        Else
          ' With no supplier, no fetch is made and the grid is not rebound; only the permission
          ' changes.
          .ContactGrid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        End If

        .ContactGrid.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' Works like Refresh_ContactGrid for contact log rows. The fetch also filters by the value
    ''' selected in the contact filter combo, so its result depends on
    ''' RefreshTabFilters_ContactLogTab having filled that combo.
    ''' </summary>
    Public Sub Refresh_ContactLogGrid()
      With _cfg.Fields

        If .SupplierID IsNot Nothing Then

          ' The combo's SelectedValue is passed as the contact filter alongside the supplier id.
          ContactLogGrid_DATA.CacheItem = APSV.DataLayer.ContactLog.Get(Nothing, .ContactLog_ContactIDFilterComboBox.SelectedValue, Nothing, .SupplierID)

          If Not ContactLogGrid_DATA.CacheItem.Success Then
            Throw New Structures.ScreenDataException(ContactLogGrid_DATA.CacheItem, False)
          End If

          .ContactLogGrid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

          Dim gridData As DataTable = ContactLogGrid_DATA.CacheItem.Data

          'Add extra bound columns
          gridData.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          gridData.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          gridData.Columns.Add(New DataColumn(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})

          'Update the main grid data with the ErrorDataSet values

          If .ContactLogGrid.ErrorData IsNot Nothing Then

            Dim unlinkedErrorRows As New List(Of String)

            For Each dr As DataRow In .ContactLogGrid.ErrorData.Rows

              ' Error rows are matched by ContactLogID; a row without one was a new log entry and
              ' is inserted at the top.
              Dim errorRowContactLogID As Integer? = dr.Field(Of Integer?)(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName)
              If errorRowContactLogID IsNot Nothing Then

                Dim matchedRows = From row As DataRow In gridData.Rows
                                  Where row.Field(Of Integer?)(Fields.ContactLogGrid_Columns.ContactLogID.ColumnName) = errorRowContactLogID
                                  Select row
                If matchedRows.Any = False Then
                  'No match found (the grid row has been deleted by another user while the Form was active, and hence removed from the grid)
                  Dim errorText As String = dr.Field(Of String)(Fields.ContactLogGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Same list format as the contact grid. For example, log 42 with error text "x
                  ' *Date required" gives "ContactLogID: 42" and then "*Date required".
                  unlinkedErrorRows.Add(String.Format("{0}: {1}{2}{3}", Fields.ContactLogGrid_Columns.ContactLogID.ColumnName, errorRowContactLogID, vbNewLine, If(errorText?.Contains("*"), errorText.Substring(errorText.IndexOf("*")) & vbNewLine, "")))
                Else
                  ' Overwrites the first matching row by position, which needs ErrorData's columns
                  ' to line up with gridData's.
                  gridData.Rows(gridData.Rows.IndexOf(matchedRows(0))).ItemArray = dr.ItemArray
                End If
              Else
                'New Row (no PK)
                Dim newRow As DataRow = gridData.NewRow
                newRow.ItemArray = dr.ItemArray
                gridData.Rows.InsertAt(newRow, 0)
              End If

            Next

            If unlinkedErrorRows.Count > 0 Then
              MessageBoxHelper.ShowOK(String.Format("Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{0}Rows affected:{1}{2}", vbNewLine & vbNewLine, vbNewLine & vbNewLine, String.Join(vbNewLine, unlinkedErrorRows.ToArray)))
            End If

            ' The error button column stays visible only when at least one error row was placed on
            ' the grid, for example 2 error rows with 1 unlinked.
            If .ContactLogGrid.ErrorData.Rows.Count > unlinkedErrorRows.Count Then
              Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            Else
              Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If

            ' Merged error rows still hold unsaved edits, so the grid is left dirty for the next
            ' save.
            .ContactLogGrid.IsDirty = True

          Else

            Fields.ContactLogGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled

            .ContactLogGrid.IsDirty = False

          End If

          'Clear the ErrorData (after it has been addressed)
          .ContactLogGrid.ErrorData = Nothing

          ' ErrorData is cleared before this bind, so the merge happens once per failed save.
          .ContactLogGrid.RefreshGrid(gridData, Nothing)

          .ContactLogGrid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        Else
          .ContactLogGrid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
        End If

        .ContactLogGrid.ControlPermissions.ApplyPermissionType()

      End With

    End Sub

    ''' <summary>
    ''' Any failure sets the screen to abort and close. Data-layer failures keep their own error
    ''' type and message, and anything else is reported as a ScreenUnhandledException.
    ''' </summary>
    Public Sub RefreshTabFilters_ContactLogTab()
      ' Fills the contact filter combo with the supplier's contacts: CONTACTID is the value and
      ' CONTACTSHORTNAME the display text. Any exception becomes an abort-and-close request
      ' instead of being thrown to the caller.
      Try
        With _cfg.Fields

          ' Requested with the current SupplierID, which is Nothing for a supplier that has not
          ' been saved.
          TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM = APSV.DataLayer.Contact_SimpleList.Get(Nothing, False, .SupplierID)
          If Not TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM.Success Then
            Throw New Structures.ScreenDataException(TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM, False)
          End If

          ' Raised around Initialize so that filling the combo does not run the screen's change
          ' handlers, for example a contact log refresh.
          SETTINGS.IsSuppressEvents = True
          .ContactLog_ContactIDFilterComboBox.Initialize(TAB_CONTACTLOG_FILTER_DATA.ContactID_CACHEITEM.Data, Silos.Contact_SimpleList.Fields.CONTACTID, Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)
          SETTINGS.IsSuppressEvents = False

        End With
      Catch sEx As Structures.ScreenDataException
        ' Keeps the data layer's own error type, message, parameter text and user message.
        _cfg.SetAbortAndClose(sEx.ErrorType, sEx.Message, ParameterText:=sEx.ParameterText, UserErrorMessage:=sEx.UserErrorMessage)
      Catch ex As Exception
        _cfg.SetAbortAndClose(MIRELIA.Common.DAL.Constants.ErrorType.ScreenUnhandledException, ex:=ex)
      Finally
        ' The check reads the shared flag, so it also reports an abort that was requested before
        ' this method ran.
        If _cfg.IsAbortAndClose Then
          MainForm.ScreenCriticalError(_cfg)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' The With block is empty, so the tab filters are always reported as valid.
    ''' </summary>
    Public Function ContactLogTabFilters_IsValid() As Boolean
      With _cfg.Fields

      End With
      Return True
    End Function

    ''' <summary>
    ''' Returns whatever is in the supplier name box, which is Nothing for a new supplier until a
    ''' name is typed.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
      With _cfg.Fields

        Return .SupplierNameTextBox.Value

      End With
    End Function

    ''' <summary>
    ''' No checks add entries to preSaveErrors, so no message is shown and the method returns True.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim preSaveErrors As New Generic.List(Of String)


        ' When there are errors, they are shown in one message, one per line.
        If preSaveErrors.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbNewLine, preSaveErrors))

        ' Saving goes ahead only when the list is empty.
        Return (preSaveErrors.Count = 0)
      End With
    End Function

    ''' <summary>
    ''' Saves the supplier and reports whether it succeeded; on success the returned id replaces
    ''' SupplierID.
    ''' </summary>
    Public Function Main_Save() As Boolean

      With _cfg.Fields

        ' Only the two address ids, SupplierID and four text values are passed. The region,
        ' address and reference number boxes are not sent by this call.
        Dim result = APSV.DataLayer.Supplier.Save(.InvoiceAddressID, .MainAddressID, .SupplierID, .SupplierNameTextBox.Value, .SupplierNotesTextBox.Value, .TelephoneNumberTextBox.Value, .VATNumberTextBox.Value)
        If result.Success Then
          ' For a new supplier this sets the id, so later saves, grid refreshes and Delete act on
          ' the saved row.
          .SupplierID = result.ReturnValue
          Me.IsDirty = False
        Else
          ' Only errors that are not validation failures are logged; the user sees the message in
          ' both cases.
          If result.IsNotValidation Then
            MainForm.LogScreenProcResultError(result)
          End If
          MessageBoxHelper.ShowOK(result.UserErrorMessage)
        End If
        ' Copied whether or not the save succeeded, so the configuration reflects the latest
        ' attempt.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation
        Return result.Success
      End With
    End Function

    ''' <summary>
    ''' Saves each changed contact row that is not marked deleted and counts successes and failures
    ''' on the grid. Nothing is caught here, so an exception from the data layer reaches the caller;
    ''' the empty Finally does nothing.
    ''' </summary>
    Public Function ContactGrid_Save() As Boolean

      Dim returnValue As Boolean

      Try


        With _cfg.Fields

          ' A grid that is not dirty is not looped over; the result is then taken straight from
          ' ContactGrid.IsSuccess.
          If .ContactGrid.IsDirty Then

            ' Counts are reset so that the success and error totals describe this save only.
            .ContactGrid.ResetCounts()

            ' Rows where HasChanged or IsDeleted is null give Nothing in the comparison, which the
            ' Where clause treats as False, so those rows are skipped. Deleted rows are not sent
            ' here.
            For Each changedRow As DataRow In From row In .ContactGrid.Data
                                              Where (row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_HASCHANGED.ColumnName) = True) _
                                                AndAlso (row.Field(Of Boolean?)(Fields.ContactGrid_Columns.COLUMN_ISDELETED.ColumnName) = False)
                                              Select row

              ' Null flag columns are sent as False through GetValueOrDefault; ids and text values
              ' may be sent as Nothing.
              Dim result = APSV.DataLayer.Contact.Save(changedRow.Field(Of Integer?)(Silos.Contact.Fields.CLIENTID),
                                                       changedRow.Field(Of Integer?)(Silos.Contact.Fields.CONTACTID),
                                                       changedRow.Field(Of String)(Silos.Contact.Fields.DEPARTMENT),
                                                       changedRow.Field(Of String)(Silos.Contact.Fields.EMAILADDRESS),
                                                       changedRow.Field(Of String)(Silos.Contact.Fields.FAXNO),
                                                       changedRow.Field(Of String)(Silos.Contact.Fields.FIRSTNAME),
                                                       changedRow.Field(Of String)(Silos.Contact.Fields.HOMEPHONE),
                                                       changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISACTIVE).GetValueOrDefault,
                                                       changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISINSTALLATIONCONTACT).GetValueOrDefault,
                                                       changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISINVOICECONTACT).GetValueOrDefault,
                                                       changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISKEYCONTACT).GetValueOrDefault,
                                                       changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISSALESCONTACT).GetValueOrDefault,
                                                       changedRow.Field(Of Boolean?)(Silos.Contact.Fields.ISTECHNICALCONTACT).GetValueOrDefault,
                                                       changedRow.Field(Of String)(Silos.Contact.Fields.LASTNAME),
                                                       changedRow.Field(Of String)(Silos.Contact.Fields.MOBILEPHONE),
                                                       changedRow.Field(Of String)(Silos.Contact.Fields.NOTES),
                                                       changedRow.Field(Of String)(Silos.Contact.Fields.OFFICEPHONE),
                                                       changedRow.Field(Of String)(Silos.Contact.Fields.POSITION),
                                                       changedRow.Field(Of Integer?)(Silos.Contact.Fields.SUPPLIERID),
                                                       changedRow.Field(Of Integer?)(Silos.Contact.Fields.TITLEID)
                       )

              ' On failure the row is marked with its error text and flag, then copied into
              ' ErrorData so that Refresh_ContactGrid can put it back on the grid.
              If Not result.Success Then
                If result.IsNotValidation Then
                  MainForm.LogScreenProcResultError(result)
                End If
                changedRow.SetField(Fields.ContactGrid_Columns.COLUMN_ERRORTEXT.ColumnName, result.UserErrorMessage)
                changedRow.SetField(Fields.ContactGrid_Columns.COLUMN_ERRORFLAG.ColumnName, True)
                If .ContactGrid.ErrorData Is Nothing Then
                  ' The first failure of a save creates ErrorData from the grid's data, so that
                  ' every failed row is imported into one table with the grid's columns.
                  .ContactGrid.ErrorData = .ContactGrid.Data.Clone
                End If
                ' The flag and text are set before the import, so the imported copy carries them.
                .ContactGrid.ErrorData.ImportRow(changedRow)
                .ContactGrid.ErrorCount += 1
              Else
                .ContactGrid.SuccessCount += 1
              End If

            Next

          End If

          ' IsSuccess is read from the grid after the counts have been updated.
          returnValue = .ContactGrid.IsSuccess

        End With

      Finally
      End Try

      Return returnValue

    End Function

    ''' <summary>
    ''' Deletes the supplier by the current SupplierID and reports failure the same way as
    ''' Main_Save. No screen state is cleared here on success.
    ''' </summary>
    Public Function Delete() As Boolean
      Dim result = APSV.DataLayer.Supplier.Delete(_cfg.Fields.SupplierID)
      If Not result.Success Then
        If result.IsNotValidation Then
          MainForm.LogScreenProcResultError(result)
        End If
        MessageBoxHelper.ShowOK(result.UserErrorMessage)
        Return False
      Else
        Return True
      End If
    End Function


  End Class

End Namespace
