' Loads one sales order and its machine details into the screen's field set, fills the lookup
' combo boxes, and writes the values back through two separate saves. RefreshControls is the main
' path. It clears the fields on the first pass, fetches the order row into SCREENDATA.CacheItem
' through LoadScreenData, and copies each column into a control or hidden field. Lookup lists and
' dependent combos are filled in an order where each list comes before its selection and before
' any combo that depends on it. Refresh_SalesOrderLineGrid rebuilds the line grid separately and
' merges back error rows kept in the grid's ErrorData. The PreSave functions check minimum values
' before Main_Save and Machine_Save send the fields to the data layer, and the saves share the
' IsDirty flag and the configuration's row-version flag.
Option Explicit On

Imports MIRELIA.Common

Namespace SalesOrder.Details
''' <summary>
''' Holds no control values of its own. Every value read or written lives in _cfg.Fields or the
''' SCREENDATA and SalesOrderLineGrid_DATA holders, so several instances built on the same
''' configuration would act on the same screen.
''' </summary>
Public Class DataBinder

  ''' <summary>
  ''' Screen configuration shared with the rest of the screen; its Fields object carries both the
  ''' visible controls and hidden key values such as SalesOrderID, ClientID and MachineID, which the
  ''' saves send back unchanged.
  ''' </summary>
  Private ReadOnly _cfg As Configuration


#Region " Properties "
  '=================================================================================================================================
  Public Property IsDirty As Boolean = False
#End Region 'Properties


#Region " Init "
  '=================================================================================================================================
  Public Sub New(configuration As Configuration)
    _cfg = configuration
    ' A new binder starts clean. Only RefreshControls and successful saves reset the flag again in
    ' this class.
    Me.IsDirty = False
  End Sub
#End Region 'Init


#Region " Refresh "
  '=================================================================================================================================
  Private Sub LoadScreenData()
    ' With no SalesOrderID the order is treated as new and the cache is emptied. Every later read
    ' of SCREENDATA.CacheItem in RefreshControls is therefore guarded by a SalesOrderID check.
    With _cfg.Fields
      If .SalesOrderID.HasValue Then
        Dim loadedItem As Common.DAL.Framework.CacheItem = MIRELIA.Common.Helpers.APSV.DataLayer.SalesOrder.Get(.SalesOrderID)
        ' A failed fetch and a fetch that returns other than exactly one row are reported
        ' separately; the True argument marks the row-count case, so zero or several matching rows
        ' stop the refresh here.
        If Not loadedItem.Success Then Throw New Common.Structures.ScreenDataException(loadedItem)
        If Not loadedItem.IsSingleRow Then Throw New Common.Structures.ScreenDataException(loadedItem, True)
        SCREENDATA.CacheItem = loadedItem
      Else
        ' Nothing here rather than an empty item, so any unguarded GetSingleValue call for a new
        ' order would fail on a null reference.
        SCREENDATA.CacheItem = Nothing
      End If
    End With 'CFG.Fields
  End Sub


  '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
  Public Sub RefreshControls()
    ' Steps run in a fixed order. The first pass resets the fields, the order row is loaded, plain
    ' values are copied, each lookup list is filled before its selection, and the dependent combos
    ' are built from values set earlier in this method. Any ScreenDataException thrown from a
    ' failed lookup leaves the screen part-filled but still turns event suppression off.
    With _cfg.Fields
      ' Control events are suppressed while values are pushed in, so handlers and dirty tracking
      ' do not fire for loaded data. Every exit, thrown or not, turns suppression back off.
      CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = True
      Try
      ' Runs only before the configuration is initialised, so later refreshes keep the user's
      ' current values for a new order instead of wiping them. Hidden fields are cleared first,
      ' then the visible controls, then the combos and machine fields.
      If Not _cfg.IsInitialised Then
        .CancelledByUID = Nothing
        .CancelledDateTime = Nothing
        .ClientID = Nothing
        .ConfirmedByUID = Nothing
        .ConfirmedDateTime = Nothing
        .EmailAddress = Nothing
        .HasSalesOrderLine = False
        .IsAncillary = False
        .IsConfirmed = False
        .IsNotConfirmed = False
        .IsSparePart = False
        .LegacyOrderNumber = Nothing
        .OrderStatusID = Nothing
        .OrderTypeID = Nothing
        .QuotedByUID = Nothing
        .QuotedDate = Nothing
        .RequisitionByUID = Nothing
        .RequisitionDate = Nothing
        .SalesOrderFullName = Nothing
        .SalesOrderID = Nothing
        .TrafficLightID = Nothing

        .ActualDeliveryDateDatePicker.Value = Nothing
        .ActualExchangeReturnDateDatePicker.Value = Nothing
        .ClientNameTextBox.Value = Nothing
        .CustomerOrderNoTextBox.Value = Nothing
        .DeliveryTotalTextBox.Value = Nothing
        .DiscountPercentTextBox.Value = Nothing
        .GoodsTotalTextBox.Value = Nothing
        .InvoicingInstructionsTextBox.Value = Nothing
        .IsServiceExchangeCheckBox.IsChecked = False
        .OrderDateTimeDateTimePicker.Value = Nothing
        .OrderNoTextBox.Value = Nothing
        .OrderStatusNameTextBox.Value = Nothing
        .OrderTotalTextBox.Value = Nothing
        .OrderTypeNameTextBox.Value = Nothing
        .ProfitTotalTextBox.Value = Nothing
        .ScheduledDeliveryDateDatePicker.Value = Nothing
        .ScheduledExchangeReturnDateDatePicker.Value = Nothing
        .SpecialInstructionsTextBox.Value = Nothing
        .SupplierPriceTotalTextBox.Value = Nothing

        .RequestedByContactIDComboBox.SelectedValue = Nothing
        .MachineID = Nothing

        .DefaultEngineerUIDComboBox.SelectedValue = Nothing
        .DeliveryOptionIDComboBox.SelectedValue = Nothing
        .InstallationDateTextBox.Value = Nothing
        .InstallationPackTextBox.Value = Nothing
        .InstallationPackSentDateDatePicker.Value = Nothing
        .MachineControlSystemIDComboBox.SelectedValue = Nothing
        .MachineCustomerPriceTextBox.Value = Nothing
        .MachineDiscountPercentTextBox.Value = Nothing
        .MachineRangeIDComboBox.SelectedValue = Nothing
        .MachineSupplierPriceTextBox.Value = Nothing
        .MazakPOTextBox.Value = Nothing
        .SerialNoTextBox.Value = Nothing
        .SpecificationDetailsTextBox.Value = Nothing
        .SupplierID = Nothing
        .WarrantyEndDateDatePicker.Value = Nothing
        .WarrantyPeriodTextBox.Value = Nothing
        .WarrantyStartDateDatePicker.Value = Nothing
        .MachineModelIDComboBox.SelectedValue = Nothing
        .SaleTypeIDComboBox.SelectedValue = Nothing

        ' The order id comes from the spawn parameters only on the first pass. After that the
        ' existing id is kept, so a refresh following a successful Main_Save, which stores the
        ' returned id, loads the saved row.
        .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
      End If

      ' Must run after SalesOrderID is settled above, since LoadScreenData chooses between
      ' fetching and clearing based on it.
      LoadScreenData()

      'Shortcircuit for performance if aborting...
      If _cfg.IsAbortAndClose Then
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
        ' Leaving here still runs the Finally block, but it skips the IsDirty reset that follows
        ' the Try.
        Exit Sub
      End If

      ' Each copy is guarded because CacheItem is Nothing for a new order. In that case the field
      ' keeps the value cleared on the first pass or typed by the user since.
      If (.SalesOrderID IsNot Nothing) Then .CancelledByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.CANCELLEDBYUID)
      If (.SalesOrderID IsNot Nothing) Then .CancelledDateTime = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.CANCELLEDDATETIME)
      If (.SalesOrderID IsNot Nothing) Then .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.CLIENTID)
      If (.SalesOrderID IsNot Nothing) Then .ConfirmedByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.CONFIRMEDBYUID)
      If (.SalesOrderID IsNot Nothing) Then .ConfirmedDateTime = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.CONFIRMEDDATETIME)
      If (.SalesOrderID IsNot Nothing) Then .EmailAddress = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.EMAILADDRESS)
      If (.SalesOrderID IsNot Nothing) Then .HasSalesOrderLine = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.HASSALESORDERLINE)
      ' For a new order on the first pass the Boolean flags are set False again after the reads.
      ' On later passes of an unsaved order they keep whatever the user or other code set.
      If (.SalesOrderID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .HasSalesOrderLine = False
      If (.SalesOrderID IsNot Nothing) Then .IsAncillary = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.ISANCILLARY)
      If (.SalesOrderID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .IsAncillary = False
      If (.SalesOrderID IsNot Nothing) Then .IsConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.ISCONFIRMED)
      If (.SalesOrderID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .IsConfirmed = False
      If (.SalesOrderID IsNot Nothing) Then .IsNotConfirmed = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.ISNOTCONFIRMED)
      If (.SalesOrderID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .IsNotConfirmed = False
      If (.SalesOrderID IsNot Nothing) Then .IsSparePart = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.ISSPAREPART)
      If (.SalesOrderID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .IsSparePart = False
      If (.SalesOrderID IsNot Nothing) Then .LegacyOrderNumber = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.LEGACYORDERNUMBER)
      If (.SalesOrderID IsNot Nothing) Then .OrderStatusID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.ORDERSTATUSID)
      If (.SalesOrderID IsNot Nothing) Then .OrderTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.ORDERTYPEID)
      If (.SalesOrderID IsNot Nothing) Then .QuotedByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.QUOTEDBYUID)
      If (.SalesOrderID IsNot Nothing) Then .QuotedDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.QUOTEDDATE)
      If (.SalesOrderID IsNot Nothing) Then .RequisitionByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.REQUISITIONBYUID)
      If (.SalesOrderID IsNot Nothing) Then .RequisitionDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.REQUISITIONDATE)
      If (.SalesOrderID IsNot Nothing) Then .SalesOrderFullName = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.SALESORDERFULLNAME)
      If (.SalesOrderID IsNot Nothing) Then .TrafficLightID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.TRAFFICLIGHTID)
      If (.SalesOrderID IsNot Nothing) Then .ActualDeliveryDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.ACTUALDELIVERYDATE)
      If (.SalesOrderID IsNot Nothing) Then .ActualExchangeReturnDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.ACTUALEXCHANGERETURNDATE)
      If (.SalesOrderID IsNot Nothing) Then .ClientNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.CLIENTNAME)
      If (.SalesOrderID IsNot Nothing) Then .CustomerOrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.CUSTOMERORDERNO)
      If (.SalesOrderID IsNot Nothing) Then .DeliveryTotalTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.DELIVERYTOTAL)
      If (.SalesOrderID IsNot Nothing) Then .DiscountPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.DISCOUNTPERCENT)
      If (.SalesOrderID IsNot Nothing) Then .GoodsTotalTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.GOODSTOTAL)
      If (.SalesOrderID IsNot Nothing) Then .InvoicingInstructionsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.INVOICINGINSTRUCTIONS)
      If (.SalesOrderID IsNot Nothing) Then .IsServiceExchangeCheckBox.IsChecked = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(DAL.Silos.SalesOrder.Fields.ISSERVICEEXCHANGE)
      If (.SalesOrderID Is Nothing) AndAlso (Not _cfg.IsInitialised) Then .IsServiceExchangeCheckBox.IsChecked = False
      If (.SalesOrderID IsNot Nothing) Then .OrderDateTimeDateTimePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.ORDERDATETIME)
      If (.SalesOrderID IsNot Nothing) Then .OrderNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.ORDERNO)
      If (.SalesOrderID IsNot Nothing) Then .OrderStatusNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.ORDERSTATUSNAME)
      If (.SalesOrderID IsNot Nothing) Then .OrderTotalTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.ORDERTOTAL)
      If (.SalesOrderID IsNot Nothing) Then .OrderTypeNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.ORDERTYPENAME)
      If (.SalesOrderID IsNot Nothing) Then .ProfitTotalTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.PROFITTOTAL)
      If (.SalesOrderID IsNot Nothing) Then .ScheduledDeliveryDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.SCHEDULEDDELIVERYDATE)
      If (.SalesOrderID IsNot Nothing) Then .ScheduledExchangeReturnDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.SCHEDULEDEXCHANGERETURNDATE)
      If (.SalesOrderID IsNot Nothing) Then .SpecialInstructionsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.SPECIALINSTRUCTIONS)
      If (.SalesOrderID IsNot Nothing) Then .SupplierPriceTotalTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.SUPPLIERPRICETOTAL)

      ' MachineID is hidden state read only so Machine_Save can send it back; it has no control of
      ' its own.
      If (.SalesOrderID IsNot Nothing) Then .MachineID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.MACHINEID)

      ' The engineer list is reloaded on every refresh, for new and existing orders alike. The
      ' combo is initialised before its SelectedValue is set so the stored id can match an item in
      ' the list.
      SCREENDATA.DefaultEngineerUIDComboBox_CACHEITEM = MIRELIA.Common.Helpers.APSV.DataLayer.Engineer.Get
      If Not SCREENDATA.DefaultEngineerUIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.DefaultEngineerUIDComboBox_CACHEITEM)
      .DefaultEngineerUIDComboBox.Initialize(SCREENDATA.DefaultEngineerUIDComboBox_CACHEITEM.Data, DAL.Silos.Engineer.Fields.ENGINEERUID, DAL.Silos.Engineer.Fields.ENGINEERUSERDISPLAYNAME)
      If (.SalesOrderID IsNot Nothing) Then .DefaultEngineerUIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.DEFAULTENGINEERUID)
      ' The Boolean argument is True only when the order is new; the same pattern is used for the
      ' other lookup lists below.
      SCREENDATA.DeliveryOptionIDComboBox_CACHEITEM = MIRELIA.Common.Helpers.APSV.DataLayer.DeliveryOption.Get(.SalesOrderID Is Nothing)
      If Not SCREENDATA.DeliveryOptionIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.DeliveryOptionIDComboBox_CACHEITEM)
      .DeliveryOptionIDComboBox.Initialize(SCREENDATA.DeliveryOptionIDComboBox_CACHEITEM.Data, DAL.Silos.DeliveryOption.Fields.DELIVERYOPTIONID, DAL.Silos.DeliveryOption.Fields.DELIVERYOPTIONNAME)
      If (.SalesOrderID IsNot Nothing) Then .DeliveryOptionIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.DELIVERYOPTIONID)
      If (.SalesOrderID IsNot Nothing) Then .InstallationDateTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.INSTALLATIONDATE)
      If (.SalesOrderID IsNot Nothing) Then .InstallationPackTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.INSTALLATIONPACK)
      If (.SalesOrderID IsNot Nothing) Then .InstallationPackSentDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.INSTALLATIONPACKSENTDATE)
      SCREENDATA.MachineControlSystemIDComboBox_CACHEITEM = MIRELIA.Common.Helpers.APSV.DataLayer.MachineControlSystem.Get(.SalesOrderID Is Nothing, Nothing)
      If Not SCREENDATA.MachineControlSystemIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.MachineControlSystemIDComboBox_CACHEITEM)
      .MachineControlSystemIDComboBox.Initialize(SCREENDATA.MachineControlSystemIDComboBox_CACHEITEM.Data, DAL.Silos.MachineControlSystem.Fields.MACHINECONTROLSYSTEMID, DAL.Silos.MachineControlSystem.Fields.MACHINECONTROLSYSTEMNAME)
      If (.SalesOrderID IsNot Nothing) Then .MachineControlSystemIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.MACHINECONTROLSYSTEMID)
      If (.SalesOrderID IsNot Nothing) Then .MachineCustomerPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.MACHINECUSTOMERPRICE)
      If (.SalesOrderID IsNot Nothing) Then .MachineDiscountPercentTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.MACHINEDISCOUNTPERCENT)
      SCREENDATA.MachineRangeIDComboBox_CACHEITEM = MIRELIA.Common.Helpers.APSV.DataLayer.MachineRange.Get(.SalesOrderID Is Nothing, Nothing)
      If Not SCREENDATA.MachineRangeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.MachineRangeIDComboBox_CACHEITEM)
      .MachineRangeIDComboBox.Initialize(SCREENDATA.MachineRangeIDComboBox_CACHEITEM.Data, DAL.Silos.MachineRange.Fields.MACHINERANGEID, DAL.Silos.MachineRange.Fields.MACHINERANGENAME)
      If (.SalesOrderID IsNot Nothing) Then .MachineRangeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.MACHINERANGEID)
      If (.SalesOrderID IsNot Nothing) Then .MachineSupplierPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(DAL.Silos.SalesOrder.Fields.MACHINESUPPLIERPRICE)
      If (.SalesOrderID IsNot Nothing) Then .MazakPOTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.MAZAKPO)
      If (.SalesOrderID IsNot Nothing) Then .SerialNoTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.SERIALNO)
      If (.SalesOrderID IsNot Nothing) Then .SpecificationDetailsTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(DAL.Silos.SalesOrder.Fields.SPECIFICATIONDETAILS)
      If (.SalesOrderID IsNot Nothing) Then .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.SUPPLIERID)
      ' Must follow the SupplierID assignment, because the selector's text is looked up from that
      ' id; for a new order without a supplier it clears the selector.
      Call SupplierIDSelector_SetDisplayValue()
      If (.SalesOrderID IsNot Nothing) Then .WarrantyEndDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.WARRANTYENDDATE)
      If (.SalesOrderID IsNot Nothing) Then .WarrantyPeriodTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.WARRANTYPERIOD)
      ' For a new order holding a warranty period, the Validated handler is called directly
      ' because control events are suppressed during the refresh. For example, a new order whose
      ' period box holds 12 gets the handler run with the text box as sender and no event args,
      ' and any message it returns is shown at once.
      If (.SalesOrderID Is Nothing) AndAlso (.WarrantyPeriodTextBox.Value IsNot Nothing) Then
        _cfg.CustomMethodResult = _cfg.CustomMethods.WarrantyPeriodTextBox_Validated(.WarrantyPeriodTextBox, Nothing)
        If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      End If
      If (.SalesOrderID IsNot Nothing) Then .WarrantyStartDateDatePicker.Value = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(DAL.Silos.SalesOrder.Fields.WARRANTYSTARTDATE)
      ' The same direct validation is done for the warranty start date of a new order; existing
      ' orders skip it and keep the stored date.
      If (.SalesOrderID Is Nothing) AndAlso (.WarrantyStartDateDatePicker.Value IsNot Nothing) Then
        _cfg.CustomMethodResult = _cfg.CustomMethods.WarrantyStartDateDatePicker_Validated(.WarrantyStartDateDatePicker, Nothing)
        If _cfg.CustomMethodResult.HasMessage Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
      End If

      ' The contact list depends on the client. With no ClientID the combo is made read-only and
      ' its list is not reloaded, so it keeps whatever list it had before.
      If .ClientID IsNot Nothing Then
        .RequestedByContactIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        SCREENDATA.RequestedByContactIDComboBox_CACHEITEM = MIRELIA.Common.Helpers.APSV.DataLayer.Contact_SimpleList.Get(.ClientID, (.SalesOrderID Is Nothing), Nothing)
        If Not SCREENDATA.RequestedByContactIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.RequestedByContactIDComboBox_CACHEITEM)
        .RequestedByContactIDComboBox.Initialize(SCREENDATA.RequestedByContactIDComboBox_CACHEITEM.Data, DAL.Silos.Contact_SimpleList.Fields.CONTACTID, DAL.Silos.Contact_SimpleList.Fields.CONTACTSHORTNAME)
      Else
        .RequestedByContactIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      End If
      ' The stored contact is selected even when the combo was made read-only above, so an order
      ' with a contact but no client still sets the value.
      If (.SalesOrderID IsNot Nothing) Then .RequestedByContactIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.REQUESTEDBYCONTACTID)


      ' The model list is filtered by the range selected earlier in this method, so the range
      ' combo must be initialised and selected first. For a new order this is the range still
      ' selected from the user's earlier choice, and no range means a read-only model combo.
      If .MachineRangeIDComboBox.SelectedValue IsNot Nothing Then
        .MachineModelIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        SCREENDATA.MachineModelIDComboBox_CACHEITEM = MIRELIA.Common.Helpers.APSV.DataLayer.MachineModel.Get(Nothing, (.SalesOrderID Is Nothing), Nothing, .MachineRangeIDComboBox.SelectedValue)
        If Not SCREENDATA.MachineModelIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.MachineModelIDComboBox_CACHEITEM)
        .MachineModelIDComboBox.Initialize(SCREENDATA.MachineModelIDComboBox_CACHEITEM.Data, DAL.Silos.MachineModel.Fields.MACHINEMODELID, DAL.Silos.MachineModel.Fields.MACHINEMODELNUMBER)
      Else
        .MachineModelIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      End If
      If (.SalesOrderID IsNot Nothing) Then .MachineModelIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.MACHINEMODELID)


      ' Sale types are fetched per order, so a new order has no list and the combo stays read-only
      ' until the order has been saved.
      If .SalesOrderID IsNot Nothing Then
        .SaleTypeIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        SCREENDATA.SaleTypeIDComboBox_CACHEITEM = MIRELIA.Common.Helpers.APSV.DataLayer.SaleType_BySalesOrder.Get(.SalesOrderID)
        If Not SCREENDATA.SaleTypeIDComboBox_CACHEITEM.Success Then Throw New Common.Structures.ScreenDataException(SCREENDATA.SaleTypeIDComboBox_CACHEITEM)
        .SaleTypeIDComboBox.Initialize(SCREENDATA.SaleTypeIDComboBox_CACHEITEM.Data, DAL.Silos.SaleType_BySalesOrder.Fields.SALETYPEID, DAL.Silos.SaleType_BySalesOrder.Fields.SALETYPENAME)
      Else
        .SaleTypeIDComboBox.ControlPermissions.DependencyPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      End If
      If (.SalesOrderID IsNot Nothing) Then .SaleTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(DAL.Silos.SalesOrder.Fields.SALETYPEID)

      Finally
        ' Runs on normal completion, on the abort exit and on any exception, so suppression is
        ' never left on after this method.
        CloudStreet.WinForms.Settings.WFSV.IsSuppressEvents = False
      End Try
      ' Values pushed in by the refresh are not user edits, so the binder is marked clean after
      ' every completed refresh.
      Me.IsDirty = False
    End With 'cfg.Fields
  End Sub


  '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
  Public Sub SetControlInitialValues()
    ' Copies only the eight date pickers' current values into their InitialValue. Called after
    ' RefreshControls, this stores the loaded dates as each picker's starting value; calling it
    ' earlier stores the cleared or previous values instead.
    With _cfg.Fields
      .ActualDeliveryDateDatePicker.InitialValue = .ActualDeliveryDateDatePicker.Value
      .ActualExchangeReturnDateDatePicker.InitialValue = .ActualExchangeReturnDateDatePicker.Value
      .OrderDateTimeDateTimePicker.InitialValue = .OrderDateTimeDateTimePicker.Value
      .ScheduledDeliveryDateDatePicker.InitialValue = .ScheduledDeliveryDateDatePicker.Value
      .ScheduledExchangeReturnDateDatePicker.InitialValue = .ScheduledExchangeReturnDateDatePicker.Value
      .InstallationPackSentDateDatePicker.InitialValue = .InstallationPackSentDateDatePicker.Value
      .WarrantyEndDateDatePicker.InitialValue = .WarrantyEndDateDatePicker.Value
      .WarrantyStartDateDatePicker.InitialValue = .WarrantyStartDateDatePicker.Value
    End With 'cfg.Fields
  End Sub


  '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
  Public Sub SupplierIDSelector_SetDisplayValue()
    ' Derives the selector's display text from the hidden SupplierID by searching suppliers with
    ' the id as the second argument. It takes the name from the first returned row, and clears the
    ' text when there is no id or no row.
    With _cfg.Fields
      If .SupplierID IsNot Nothing Then
        Dim cacheitem = MIRELIA.Common.Helpers.APSV.DataLayer.Supplier_Search.Get(Nothing, .SupplierID)
        Dim dt = cacheitem.Data
        If Common.Helpers.GeneralHelpers.IsNotEmpty(dt) Then
          .SupplierIDSelector.Value = dt.Rows(0).Field(Of String)(DAL.Silos.Supplier_Search.Fields.SUPPLIERNAME).ToString
        Else
          .SupplierIDSelector.Value = Nothing
        End If
      Else
        .SupplierIDSelector.Value = Nothing
      End If
    End With 'cfg.Fields
  End Sub
#End Region 'Refresh


#Region " Form Refresh "
  '=================================================================================================================================
  Public Sub Refresh_SalesOrderLineGrid()
    ' Fills the line grid only for a saved order. It fetches the lines, adds five bookkeeping
    ' columns, merges any rows kept in the grid's ErrorData, hands the table to the grid and sets
    ' permissions. For a new order nothing is fetched and the grid is disabled.
    With _cfg.Fields

      If .SalesOrderID IsNot Nothing Then

        SalesOrderLineGrid_DATA.CacheItem = MIRELIA.Common.Helpers.APSV.DataLayer.SalesOrderLine_GridList.Get(.SalesOrderID)
        If Not SalesOrderLineGrid_DATA.CacheItem.Success Then Throw New Common.Structures.ScreenDataException(SalesOrderLineGrid_DATA.CacheItem)
        ' The runtime permission is enabled before the data is built; the design permission is set
        ' after RefreshGrid, and both take effect only in ApplyPermissionType at the end.
        .SalesOrderLineGrid.ControlPermissions.RuntimePermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Dim gridData As Data.DataTable = SalesOrderLineGrid_DATA.CacheItem.Data
        With gridData

          ' Loaded rows start valid, not deleted, unchanged, unflagged and with empty error text.
          ' The ErrorData rows copied in below must share this column layout, since whole
          ' ItemArrays are assigned.
          .Columns.Add(New Data.DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISVALID.ColumnName, GetType(Boolean)) With {.DefaultValue = True})
          .Columns.Add(New Data.DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ISDELETED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New Data.DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_HASCHANGED.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New Data.DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG.ColumnName, GetType(Boolean)) With {.DefaultValue = False})
          .Columns.Add(New Data.DataColumn(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName, GetType(String)) With {.DefaultValue = ""})
          ' An error row whose SalesOrderLineID matches a loaded row overwrites that row's values.
          ' A row with an id that no longer exists is listed for the user. A row without an id is
          ' added to the top of the grid.
          If _cfg.Fields.SalesOrderLineGrid.ErrorData IsNot Nothing Then
            Dim listNoDataRow As New List(Of String)
            For Each errorRow As Data.DataRow In _cfg.Fields.SalesOrderLineGrid.ErrorData.Rows
              Dim SalesOrderLineID As Integer? = errorRow.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName)
              If SalesOrderLineID IsNot Nothing Then
                ' Matching compares nullable ids, so only a loaded row with the same non-null id
                ' is selected; when duplicates match, the first is used.
                Dim dr = (From row As DataRow In .Rows Where row.Field(Of Integer?)(Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName) = SalesOrderLineID).Select(Function(row) row)
                If dr.Any = False Then
                  Dim ErrorText As String = errorRow.Field(Of String)(Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT.ColumnName)
                  ' Each entry is the id line plus the error text from its first asterisk onward.
                  ' For example, id 42 with text "Qty * must be above 0" gives "SalesOrderLineID:
                  ' 42" followed by "* must be above 0"; text without an asterisk adds nothing
                  ' after the id line.
                  listNoDataRow.Add($"{Fields.SalesOrderLineGrid_Columns.SalesOrderLineID.ColumnName}: {SalesOrderLineID.ToString}{vbCrLf}{If(ErrorText?.Contains("*"), ErrorText.Substring(ErrorText.IndexOf("*")) & vbCrLf, "")}" & "")
                Else
                  .Rows(.Rows.IndexOf(dr(0))).ItemArray = errorRow.ItemArray
                End If
              Else
                ' Error rows without an id are inserted at index 0 one by one, so with two such
                ' rows the second ends up above the first.
                Dim newRow As DataRow = .NewRow
                newRow.ItemArray = errorRow.ItemArray
                .Rows.InsertAt(newRow, 0)
              End If
            Next
            ' All orphaned errors are reported in one message box rather than one box per row.
            If listNoDataRow.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK($"Some row error(s) could not be displayed on the grid as the related grid row no longer exists. The related grid row may have been updated or deleted by another user.{vbCrLf & vbCrLf}Rows affected:{vbCrLf & vbCrLf}" & String.Join(vbCrLf, listNoDataRow.ToArray))
            ' The error button column becomes read-only when at least one error row was placed in
            ' the grid. For example, 3 error rows with 1 orphan gives 3 > 1, so read-only; 2 rows
            ' that are both orphans gives 2 > 2 false, so disabled.
            If _cfg.Fields.SalesOrderLineGrid.ErrorData.Rows.Count > listNoDataRow.Count Then
              Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
            Else
              Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            End If
            ' The grid is marked dirty because the restored error rows hold values that were never
            ' saved.
            _cfg.Fields.SalesOrderLineGrid.IsDirty = True
          Else
            Fields.SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
            _cfg.Fields.SalesOrderLineGrid.IsDirty = False
          End If
          ' ErrorData is cleared once applied, so the next refresh loads plain data and does not
          ' merge the same errors again.
          _cfg.Fields.SalesOrderLineGrid.ErrorData = Nothing

          _cfg.Fields.SalesOrderLineGrid.RefreshGrid(gridData, Nothing)
        End With 'SalesOrderLineGrid_DATA.CacheItem.Data

        ' Set after RefreshGrid, so the grid is enabled only once its data is in place.
        .SalesOrderLineGrid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

      Else
        .SalesOrderLineGrid.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Disabled
      End If

      ' Applies the permissions set above in both branches, so a switch from an order with lines
      ' to a new order disables the grid visibly.
      .SalesOrderLineGrid.ControlPermissions.ApplyPermissionType()

    End With 'cfg.Fields
  End Sub
#End Region 'Form Refresh


#Region " UI Code "
  '=================================================================================================================================
  Public Function GetScreenSubTitle() As String
    ' Returns the hidden full-name field, which is Nothing for a new order after the first refresh
    ' until it is saved and refreshed.
    With _cfg.Fields
      GetScreenSubTitle = .SalesOrderFullName
    End With 'cfg.Fields
  End Function
#End Region 'UI Code


#Region " Save "
  '=================================================================================================================================
  Public Function Main_PreSave() As Boolean

    ' An empty delivery total passes; only a value below the control's MinValue fails. For
    ' example, with MinValue 0 and a value of -5, a message is shown and False is returned so the
    ' save can be stopped.
    With _cfg.Fields
      Dim messages As New List(Of String)
      If .DeliveryTotalTextBox.Value IsNot Nothing Then
        If (.DeliveryTotalTextBox.Value < .DeliveryTotalTextBox.MinValue) Then messages.Add($"* Delivery is less than the minimum value ({.DeliveryTotalTextBox.MinValue})")
      End If
      If messages.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages))
      Main_PreSave = (messages.Count = 0)
    End With 'cfg.Fields
  End Function


  '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
  Public Function Machine_PreSave() As Boolean

    ' All four machine checks run before any message is shown, so the user sees every failing
    ' field in one box; empty values are skipped and the function returns True only when no check
    ' failed.
    With _cfg.Fields
      Dim messages As New List(Of String)
      If .MachineCustomerPriceTextBox.Value IsNot Nothing Then
        If (.MachineCustomerPriceTextBox.Value < .MachineCustomerPriceTextBox.MinValue) Then messages.Add($"* Customer Price is less than the minimum value ({.MachineCustomerPriceTextBox.MinValue})")
      End If
      If .MachineDiscountPercentTextBox.Value IsNot Nothing Then
        If (.MachineDiscountPercentTextBox.Value < .MachineDiscountPercentTextBox.MinValue) Then messages.Add($"* Discount is less than the minimum value ({.MachineDiscountPercentTextBox.MinValue})")
      End If
      If .MachineSupplierPriceTextBox.Value IsNot Nothing Then
        If (.MachineSupplierPriceTextBox.Value < .MachineSupplierPriceTextBox.MinValue) Then messages.Add($"* Supplier Price is less than the minimum value ({.MachineSupplierPriceTextBox.MinValue})")
      End If
      If .WarrantyPeriodTextBox.Value IsNot Nothing Then
        If (.WarrantyPeriodTextBox.Value < .WarrantyPeriodTextBox.MinValue) Then messages.Add($"* Warranty Months is less than the minimum value ({.WarrantyPeriodTextBox.MinValue})")
      End If
      If messages.Count > 0 Then CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(String.Join(vbCrLf, messages))
      Machine_PreSave = (messages.Count = 0)
    End With 'cfg.Fields
  End Function


  '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
  Public Function Main_Save() As Boolean

    ' Sends the visible header controls together with the hidden fields kept from the load, such
    ' as ClientID, confirmation and cancellation data and totals, so those columns are written
    ' back with their loaded values.
    With _cfg.Fields
      Dim procResult = MIRELIA.Common.Helpers.APSV.DataLayer.SalesOrder.Save(
                                  .ActualDeliveryDateDatePicker.Value,
                                  .ActualExchangeReturnDateDatePicker.Value,
                                  .CustomerOrderNoTextBox.Value,
                                  .DeliveryTotalTextBox.Value,
                                  .InvoicingInstructionsTextBox.Value,
                                  .IsServiceExchangeCheckBox.IsChecked,
                                  .OrderDateTimeDateTimePicker.Value,
                                  .OrderNoTextBox.Value,
                                  .OrderTypeID,
                                  .RequestedByContactIDComboBox.SelectedValue,
                                  .SalesOrderID,
                                  .ScheduledDeliveryDateDatePicker.Value,
                                  .ScheduledExchangeReturnDateDatePicker.Value,
                                  .SpecialInstructionsTextBox.Value,
                                  .ClientID,
                                  .CancelledByUID,
                                  .CancelledDateTime,
                                  .ConfirmedByUID,
                                  .ConfirmedDateTime,
                                  .DiscountPercentTextBox.Value,
                                  .GoodsTotalTextBox.Value,
                                  .LegacyOrderNumber,
                                  .OrderTotalTextBox.Value,
                                  .ProfitTotalTextBox.Value,
                                  .QuotedByUID,
                                  .QuotedDate,
                                  .RequisitionByUID,
                                  .RequisitionDate,
                                  .SupplierPriceTotalTextBox.Value
                                )

      If procResult.Success Then
        ' Storing the returned id turns a new order into a saved one. Machine_Save sends
        ' .SalesOrderID, which for a new order has a value only after this succeeds, and a later
        ' refresh then loads the saved row.
        .SalesOrderID = procResult.ReturnValue
        Me.IsDirty = False
      Else
        ' Only failures that are not validation failures are logged, but the user message is shown
        ' in both cases.
        If procResult.IsNotValidation Then Call MainForm.LogScreenProcResultError(procResult)

        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
      End If

      ' The row-version flag is copied on success and failure alike, so it always reflects the
      ' most recent save call of either kind.
      _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

      Main_Save = procResult.Success

    End With 'cfg.Fields
  End Function


  '-----------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
  Public Function Machine_Save() As Boolean

    With _cfg.Fields
      ' Sends the machine controls together with the hidden MachineID and SupplierID from the load
      ' and the current SalesOrderID.
      Dim procResult = MIRELIA.Common.Helpers.APSV.DataLayer.Machine.Save(
                                  .DefaultEngineerUIDComboBox.SelectedValue,
                                  .DeliveryOptionIDComboBox.SelectedValue,
                                  .InstallationPackTextBox.Value,
                                  .InstallationPackSentDateDatePicker.Value,
                                  .MachineControlSystemIDComboBox.SelectedValue,
                                  .MachineCustomerPriceTextBox.Value,
                                  .MachineDiscountPercentTextBox.Value,
                                  .MachineID,
                                  .MachineModelIDComboBox.SelectedValue,
                                  .MachineSupplierPriceTextBox.Value,
                                  .MazakPOTextBox.Value,
                                  .SalesOrderID,
                                  .SaleTypeIDComboBox.SelectedValue,
                                  .SerialNoTextBox.Value,
                                  .SpecificationDetailsTextBox.Value,
                                  .SupplierID,
                                  .WarrantyEndDateDatePicker.Value,
                                  .WarrantyPeriodTextBox.Value,
                                  .WarrantyStartDateDatePicker.Value
                                )

      If procResult.Success Then
        ' Clears the same IsDirty flag as Main_Save, so after both saves run, the last successful
        ' one leaves the binder clean.
        Me.IsDirty = False
      Else
        If procResult.IsNotValidation Then Call MainForm.LogScreenProcResultError(procResult)

        CloudStreet.WinForms.Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
      End If

      ' Overwrites any row-version flag left by Main_Save, so callers reading it after both saves
      ' see only this call's result.
      _cfg.HasRowVersionValidation = procResult.HasRowVersionValidation

      Machine_Save = procResult.Success

    End With 'cfg.Fields

  End Function
#End Region 'Save


End Class
End Namespace
