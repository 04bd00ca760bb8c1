' Binds one machine record to a details screen and writes it back. RefreshControls resets the
' shared field set on first use and takes the machine ID from the spawn parameters. It then has
' LoadScreenData place the machine row in the SCREENDATA cache and copies that row's columns into
' the fields, filling the engineer and control-system combo boxes from lookup lists as it goes.
' Main_PreSave checks input before Main_Save sends the field values to the data layer and stores
' the returned ID. Control events stay suppressed while values are written, and IsDirty is cleared
' after a refresh and after a successful save.
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.Structures
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Helpers

Namespace Machine.Details
Public Class DataBinder

#Region " PROPERTIES & VARIABLES "
    ''' <summary>
    ''' Supplies the Fields bag of IDs and controls and the spawn parameters. It also holds the
    ''' IsInitialised, IsAbortAndClose and HasRowVersionValidation flags that this class reads or
    ''' writes.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Cleared at construction, at the end of a refresh that is not aborted, and after a successful
    ''' save. Nothing in this class sets it to True.
    ''' </summary>
    Public Property IsDirty As Boolean = False
#End Region

#Region " CONSTRUCTOR "
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub
#End Region

#Region " INTERNAL "
    ''' <summary>
    ''' Every later GetSingleValue read comes from the cache filled here. Those reads are guarded by
    ''' the same MachineID.HasValue test, so the Nothing cache used for a new machine is never read.
    ''' </summary>
    Private Sub LoadScreenData()
        With _cfg.Fields

            If .MachineID.HasValue Then
                Dim success = APSV.DataLayer.Machine.Get(.MachineID)
                If Not success.Success Then Throw New ScreenDataException(success)
                ' Zero rows and several rows both fail here, and the True argument marks this
                ' row-count case apart from a failed call.
                If Not success.IsSingleRow Then Throw New ScreenDataException(success, True)
                SCREENDATA.CacheItem = success
            Else
                SCREENDATA.CacheItem = Nothing
            End If

        End With
    End Sub
#End Region

#Region " INTERFACE "
    Public Sub RefreshControls()
        With _cfg.Fields

            WFSV.IsSuppressEvents = True
            Try

            ' Fields are wiped only on first use. A later refresh keeps the current MachineID, so
            ' after Main_Save stores a new ID (say 42), the next refresh reloads row 42.
            If Not _cfg.IsInitialised Then

                .ClientID = Nothing
                .DeliveryOptionID = Nothing
                .HasBeenTransferred = False
                .MachineCustomerPrice = Nothing
                .MachineDiscountPercent = Nothing
                .MachineFullName = Nothing
                .MachineID = Nothing
                .MachineModelID = Nothing
                .MachineRangeID = Nothing
                .MachineSupplierPrice = Nothing
                .OrderStatusID = Nothing
                .SalesOrderID = Nothing
                .SaleTypeID = Nothing
                .ClientNameTextBox.Value = Nothing
                .COANoTextBox.Value = Nothing
                .DefaultEngineerUIDComboBox.SelectedValue = Nothing
                .InstallationDateTextBox.Value = Nothing
                .InstallationPackTextBox.Value = Nothing
                .InstallationPackSentDateDatePicker.Value = Nothing
                .LadderTextBox.Value = Nothing
                .MachineControlSystemIDComboBox.SelectedValue = Nothing
                .MachineModelNumberTextBox.Value = Nothing
                .MachineRangeNameTextBox.Value = Nothing
                .MainASoftwareTextBox.Value = Nothing
                .MainBSoftwareTextBox.Value = Nothing
                .MazakPOTextBox.Value = Nothing
                .NCControlUnitTextBox.Value = Nothing
                .NCModelTextBox.Value = Nothing
                .NCSerialNoTextBox.Value = Nothing
                .OEMNoTextBox.Value = Nothing
                .OrderNoTextBox.Value = Nothing
                .PreviousOwnerClientNameTextBox.Value = Nothing
                .SaleTypeNameTextBox.Value = Nothing
                .SerialNoTextBox.Value = Nothing
                .SpecificationDetailsTextBox.Value = Nothing
                .SupplierID = Nothing
                .TransferDateTextBox.Value = Nothing
                .WarrantyEndDateDatePicker.Value = Nothing
                .WarrantyPeriodTextBox.Value = Nothing
                .WarrantyStartDateDatePicker.Value = Nothing

                ' A MachineID of Nothing from the spawn parameters means a new, unsaved machine.
                .MachineID = _cfg.SpawnParameters.MachineID

            End If

            ' This can throw ScreenDataException. The Finally block below still lifts event
            ' suppression when it does.
            LoadScreenData()

            ' When the configuration asks to abort, no values are bound and IsDirty keeps its
            ' current value.
            If _cfg.IsAbortAndClose Then

                WFSV.IsSuppressEvents = False

            Else


                ' For a new machine each guarded read is skipped. The field keeps its earlier
                ' value: the reset value on first use, or the current value on a later refresh.
                If .MachineID.HasValue Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.CLIENTID)
                If .MachineID.HasValue Then .DeliveryOptionID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.DELIVERYOPTIONID)
                If .MachineID.HasValue Then .HasBeenTransferred = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(Silos.Machine.Fields.HASBEENTRANSFERRED)
                ' HasBeenTransferred is a plain Boolean. With no machine it is forced to False
                ' only before initialisation.
                If Not .MachineID.HasValue Then
                    If Not _cfg.IsInitialised Then .HasBeenTransferred = False
                End If
                If .MachineID.HasValue Then .MachineCustomerPrice = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.Machine.Fields.MACHINECUSTOMERPRICE)
                If .MachineID.HasValue Then .MachineDiscountPercent = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.Machine.Fields.MACHINEDISCOUNTPERCENT)
                If .MachineID.HasValue Then .MachineFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.MACHINEFULLNAME)
                If .MachineID.HasValue Then .MachineModelID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.MACHINEMODELID)
                If .MachineID.HasValue Then .MachineRangeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.MACHINERANGEID)
                If .MachineID.HasValue Then .MachineSupplierPrice = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(Silos.Machine.Fields.MACHINESUPPLIERPRICE)
                If .MachineID.HasValue Then .OrderStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.ORDERSTATUSID)
                If .MachineID.HasValue Then .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.SALESORDERID)
                If .MachineID.HasValue Then .SaleTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.SALETYPEID)
                If .MachineID.HasValue Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.CLIENTNAME)
                If .MachineID.HasValue Then .COANoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.COANO)

                ' The engineer list is loaded on every refresh, for new and existing machines
                ' alike. The combo box gets its data source before the stored UID is applied to
                ' SelectedValue.
                SCREENDATA.DefaultEngineerUIDComboBox_CACHEITEM = APSV.DataLayer.Engineer.Get()

                If Not SCREENDATA.DefaultEngineerUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DefaultEngineerUIDComboBox_CACHEITEM)
                .DefaultEngineerUIDComboBox.Initialize(SCREENDATA.DefaultEngineerUIDComboBox_CACHEITEM.Data, Silos.Engineer.Fields.ENGINEERUID, Silos.Engineer.Fields.ENGINEERUSERDISPLAYNAME)
                If .MachineID.HasValue Then .DefaultEngineerUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.DEFAULTENGINEERUID)
                If .MachineID.HasValue Then .InstallationDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.Machine.Fields.INSTALLATIONDATE)
                If .MachineID.HasValue Then .InstallationPackTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.INSTALLATIONPACK)
                If .MachineID.HasValue Then .InstallationPackSentDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.Machine.Fields.INSTALLATIONPACKSENTDATE)
                If .MachineID.HasValue Then .LadderTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.LADDER)
                ' The argument is True when there is no machine ID, so the lookup request differs
                ' between new and existing records.
                SCREENDATA.MachineControlSystemIDComboBox_CACHEITEM = APSV.DataLayer.MachineControlSystem.Get(Not .MachineID.HasValue)

                If Not SCREENDATA.MachineControlSystemIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.MachineControlSystemIDComboBox_CACHEITEM)
                .MachineControlSystemIDComboBox.Initialize(SCREENDATA.MachineControlSystemIDComboBox_CACHEITEM.Data, Silos.MachineControlSystem.Fields.MACHINECONTROLSYSTEMID, Silos.MachineControlSystem.Fields.MACHINECONTROLSYSTEMNAME)
                If .MachineID.HasValue Then .MachineControlSystemIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.MACHINECONTROLSYSTEMID)
                If .MachineID.HasValue Then .MachineModelNumberTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.MACHINEMODELNUMBER)
                If .MachineID.HasValue Then .MachineRangeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.MACHINERANGENAME)
                If .MachineID.HasValue Then .MainASoftwareTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.MAINASOFTWARE)
                If .MachineID.HasValue Then .MainBSoftwareTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.MAINBSOFTWARE)
                If .MachineID.HasValue Then .MazakPOTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.MAZAKPO)
                If .MachineID.HasValue Then .NCControlUnitTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.NCCONTROLUNIT)
                If .MachineID.HasValue Then .NCModelTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.NCMODEL)
                If .MachineID.HasValue Then .NCSerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.NCSERIALNO)
                If .MachineID.HasValue Then .OEMNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.OEMNO)
                If .MachineID.HasValue Then .OrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.ORDERNO)
                If .MachineID.HasValue Then .PreviousOwnerClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.PREVIOUSOWNERCLIENTNAME)
                If .MachineID.HasValue Then .SaleTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.SALETYPENAME)
                If .MachineID.HasValue Then .SerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.SERIALNO)
                If .MachineID.HasValue Then .SpecificationDetailsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Silos.Machine.Fields.SPECIFICATIONDETAILS)
                If .MachineID.HasValue Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.SUPPLIERID)
                ' Runs after SupplierID is assigned, so the selector text matches the supplier
                ' just loaded. It is blank for a new machine with no supplier.
                SupplierIDSelector_SetDisplayValue()
                If .MachineID.HasValue Then .TransferDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.Machine.Fields.TRANSFERDATE)
                If .MachineID.HasValue Then .WarrantyEndDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.Machine.Fields.WARRANTYENDDATE)
                If .MachineID.HasValue Then .WarrantyPeriodTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Silos.Machine.Fields.WARRANTYPERIOD)
                If .MachineID.HasValue Then .WarrantyStartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(Silos.Machine.Fields.WARRANTYSTARTDATE)

                ' Clearing IsDirty after binding keeps the values just loaded from counting as
                ' user edits.
                WFSV.IsSuppressEvents = False

                IsDirty = False

            End If
            Finally
                ' Re-enables events on every exit path, including when a data-layer call above
                ' throws.
                WFSV.IsSuppressEvents = False
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Records the current values of the three date pickers as their InitialValue baseline. Call it
    ''' after RefreshControls so the baseline holds the loaded values, not the reset ones.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields
            .InstallationPackSentDateDatePicker.InitialValue = .InstallationPackSentDateDatePicker.Value
            .WarrantyEndDateDatePicker.InitialValue = .WarrantyEndDateDatePicker.Value
            .WarrantyStartDateDatePicker.InitialValue = .WarrantyStartDateDatePicker.Value

        End With
    End Sub

    ''' <summary>
    ''' Turns SupplierID into display text by searching suppliers by that ID and taking SUPPLIERNAME
    ''' from the first row. For example, SupplierID 7 with one matching row shows that name, while
    ''' an empty result or no SupplierID leaves the selector blank.
    ''' </summary>
    Public Sub SupplierIDSelector_SetDisplayValue()
        With _cfg.Fields

            If .SupplierID.HasValue Then
                Dim DISPLAYVALUECACHE = APSV.DataLayer.Supplier_Search.Get(Nothing, .SupplierID).Data

                If GeneralHelpers.IsNotEmpty(DISPLAYVALUECACHE) Then
                    .SupplierIDSelector.Value = DISPLAYVALUECACHE.Rows(0).Field(Of String)(Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString()
                Else
                    .SupplierIDSelector.Value = Nothing
                End If
            Else
                .SupplierIDSelector.Value = Nothing
            End If

        End With
    End Sub

    ''' <summary>
    ''' Returns the MachineFullName read from the cache. For a new machine before its first save it
    ''' is Nothing.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        Return _cfg.Fields.MachineFullName
    End Function

    ''' <summary>
    ''' Gathers every validation message first and shows them together in one box. It returns True
    ''' only when the list is empty.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        Dim messages As New List(Of String)
        Dim success As Boolean

        With _cfg.Fields
            ' A blank warranty period passes, since only a present value is compared. For example,
            ' with MinValue 1 and a value of 0, a message citing 1 is added and the method returns
            ' False.
            If .WarrantyPeriodTextBox.Value IsNot Nothing Then
                If .WarrantyPeriodTextBox.Value < .WarrantyPeriodTextBox.MinValue Then
                    messages.Add(String.Format("* Warranty Months is less than the minimum value ({0})", .WarrantyPeriodTextBox.MinValue))
                End If
            End If

        End With

        If messages.Count > 0 Then
            MessageBoxHelper.ShowOK(String.Join(vbNewLine, messages), False)
        End If

        success = (messages.Count = 0)
        Return success
    End Function

    ''' <summary>
    ''' Sends the current field and control values to the data layer in one call and returns whether
    ''' it succeeded.
    ''' </summary>
    Public Function Main_Save() As Boolean
        With _cfg.Fields

            Dim procResult = APSV.DataLayer.Machine.Save(.DefaultEngineerUIDComboBox.SelectedValue, .DeliveryOptionID, .InstallationPackTextBox.Value, .InstallationPackSentDateDatePicker.Value, .MachineControlSystemIDComboBox.SelectedValue, .MachineCustomerPrice, .MachineDiscountPercent, .MachineID, .MachineModelID, .MachineSupplierPrice, .MazakPOTextBox.Value, .SalesOrderID, .SaleTypeID, .SerialNoTextBox.Value, .SpecificationDetailsTextBox.Value, .SupplierID, .WarrantyEndDateDatePicker.Value, .WarrantyPeriodTextBox.Value, .WarrantyStartDateDatePicker.Value)

            If procResult.Success Then

                ' On success the returned ID replaces MachineID, so a new record becomes an
                ' existing one and later refreshes and saves target it.
                .MachineID = procResult.ReturnValue
                IsDirty = False

            Else

                ' Only non-validation failures are logged. Validation failures go straight to the
                ' user message below.
                If procResult.IsNotValidation Then _
                    MainForm.LogScreenProcResultError(procResult)

                MessageBoxHelper.ShowOK(procResult.UserErrorMessage(), False)

            End If

            ' Copied after both success and failure, so the configuration reflects the outcome of
            ' the latest save attempt.
            _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

            Return procResult.Success

        End With
    End Function
#End Region

End Class
End Namespace
