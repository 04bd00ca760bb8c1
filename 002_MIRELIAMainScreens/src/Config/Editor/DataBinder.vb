' Moves the options record between the data layer and the dialog's controls. RefreshControls
' clears the fields on first load and fetches the record through LoadScreenData into
' SCREENDATA.CacheItem. It then copies each column into its control while events are suppressed.
' Main_PreSave and Main_Save send the control values back and keep the returned ID. IsDirty is
' cleared after a full load or a successful save, and Configuration.Refresh uses it to decide
' whether to reload.
Imports MIRELIA.Common
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Settings

Namespace Config.Editor
    Public Class DataBinder
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Read by Configuration.Refresh: while it is True, a refresh reloads the controls from the
        ''' stored record.
        ''' </summary>
        Public Property IsDirty As Boolean = False
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            IsDirty = False
        End Sub

        ''' <summary>
        ''' Throws ScreenDataException when the fetch fails or does not return a single row. With no
        ''' ConfigID the cache is cleared, so the screen starts blank.
        ''' </summary>
        Private Sub LoadScreenData()
            With _cfg.Fields
                If .ConfigID.HasValue Then
                    'GET THE CONFIG DATA OBJECT
                    Dim cacheItem = APSV.DataLayer.Config.Get(.ConfigID)
                    If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False)
                    If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
                    SCREENDATA.CacheItem = cacheItem
                Else
                    SCREENDATA.CacheItem = Nothing
                End If
            End With
        End Sub
        Public Sub RefreshControls()
            With _cfg.Fields

                ' Events are suppressed while values are assigned so the change handlers stay
                ' silent. Every exit, thrown or not, turns them back on.
                WFSV.IsSuppressEvents = True
                Try

                ' On the first load only, every field is cleared and ConfigID is taken from the
                ' spawn parameters, so a missing ID leaves all controls empty.
                If Not (_cfg.IsInitialised) Then
                    ' ApplicationTitle has no control of its own; it is kept on Fields so that
                    ' Main_Save can send it back.
                    .ApplicationTitle = Nothing
                    .ConfigID = Nothing
                    .CompanyEmailAddressTextBox.Value = Nothing
                    .CompanyFooterTextTextBox.Value = Nothing
                    .CurrentDateTimeDateTimePicker.Value = Nothing
                    .OrderNumberPrefixTextBox.Value = Nothing
                    .QuotePriceDetailsTextTextBox.Value = Nothing
                    .QuoteResponsibilityTextTextBox.Value = Nothing
                    .QuoteServiceExchangeTextTextBox.Value = Nothing
                    .ReportAddressTextTextBox.Value = Nothing
                    .ReportContactTextTextBox.Value = Nothing
                    .ReportFileFolderTextBox.Value = Nothing
                    .TestEmailAddressTextBox.Value = Nothing
                    .ConfigID = _cfg.SpawnParameters.ConfigID
                End If
                ' An exception thrown here passes through the Finally, which restores events, and
                ' up to Configuration.Refresh, which sets the abort flag.
                LoadScreenData()

                ' Leaving here skips the IsDirty reset below.
                If _cfg.IsAbortAndClose Then
                    WFSV.IsSuppressEvents = False
                    Exit Sub
                End If

                ' Each assignment is guarded by ConfigID, so a new record keeps the cleared
                ' values. GetSingleValue reads one column from the single cached row.
                If .ConfigID.HasValue Then .ApplicationTitle = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.APPLICATIONTITLE, True)
                If .ConfigID.HasValue Then .CompanyEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.COMPANYEMAILADDRESS, True)
                If .ConfigID.HasValue Then .CompanyFooterTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.COMPANYFOOTERTEXT, True)
                ' The date column is read as Date?, so a missing value stays Nothing.
                If .ConfigID.HasValue Then .CurrentDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Common.DAL.Silos.Config.Fields.CURRENTDATETIME, True)
                If .ConfigID.HasValue Then .OrderNumberPrefixTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.ORDERNUMBERPREFIX, True)
                If .ConfigID.HasValue Then .QuotePriceDetailsTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.QUOTEPRICEDETAILSTEXT, True)
                If .ConfigID.HasValue Then .QuoteResponsibilityTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.QUOTERESPONSIBILITYTEXT, True)
                If .ConfigID.HasValue Then .QuoteServiceExchangeTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.QUOTESERVICEEXCHANGETEXT, True)
                If .ConfigID.HasValue Then .ReportAddressTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.REPORTADDRESSTEXT, True)
                If .ConfigID.HasValue Then .ReportContactTextTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.REPORTCONTACTTEXT, True)
                If .ConfigID.HasValue Then .ReportFileFolderTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.REPORTFILEFOLDER, True)
                If .ConfigID.HasValue Then .TestEmailAddressTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.Config.Fields.TESTEMAILADDRESS, True)

                Finally
                    WFSV.IsSuppressEvents = False
                End Try
                ' Runs only when the load completed; an exception or the early exit above leaves
                ' IsDirty unchanged.
                IsDirty = False
            End With
        End Sub

        ''' <summary>
        ''' Records only the date picker's current value as its initial value. Call it after
        ''' RefreshControls so that this value is the loaded one.
        ''' </summary>
        Public Sub SetControlInitialValues()
            With _cfg.Fields
                .CurrentDateTimeDateTimePicker.InitialValue = .CurrentDateTimeDateTimePicker.Value
            End With
        End Sub

        ''' <summary>
        ''' Collected messages are shown together, one per line, and the save proceeds only when the
        ''' list is empty.
        ''' </summary>
        Public Function Main_PreSave() As Boolean
            With _cfg.Fields
                'CAPTURE ERRORS
                Dim errors As New List(Of String)

                If errors.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, errors), AbortAndCloseScreen:=False)
                Return (errors.Count = 0)
            End With
        End Function

        Public Function Main_Save() As Boolean
            With _cfg.Fields
                ' Arguments are positional, so their order, with the report address and contact
                ' values last, must match the parameter list of the data layer's Save.
                Dim result As MIRELIA.Common.DAL.Framework.ProcResult = APSV.DataLayer.Config.Save(.ApplicationTitle, .CompanyEmailAddressTextBox.Value, .CompanyFooterTextTextBox.Value, .ConfigID, .CurrentDateTimeDateTimePicker.Value, .OrderNumberPrefixTextBox.Value, .QuotePriceDetailsTextTextBox.Value, .QuoteResponsibilityTextTextBox.Value, .QuoteServiceExchangeTextTextBox.Value, .ReportFileFolderTextBox.Value, .TestEmailAddressTextBox.Value, .ReportAddressTextTextBox.Value, .ReportContactTextTextBox.Value)
                If result.Success Then
                    ' ReturnValue becomes the record ID, so after the first save of a new record,
                    ' later saves refer to that ID.
                    .ConfigID = result.ReturnValue
                    IsDirty = False
                Else
                    ' Only non-validation failures are logged, but every failure shows its user
                    ' message.
                    If (result.IsNotValidation) Then MainForm.LogScreenProcResultError(result)
                    CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), AbortAndCloseScreen:=False)
                End If
                ' Copied on both success and failure.
                _cfg.HasRowVersionValidation = result.HasRowVersionValidation
                Return result.Success
            End With
        End Function

    End Class
End Namespace
