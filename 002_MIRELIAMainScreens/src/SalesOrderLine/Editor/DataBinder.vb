' Loads one sales order line into the editor's fields, validates and saves it, and deletes it,
' with all shared state kept on the configuration's Fields object and in SCREENDATA.
' RefreshControls first loads the line's cached row through LoadScreenData, or on first load
' clears the fields and takes IDs from the spawn parameters. It then fills each control in a fixed
' order, because later fields depend on earlier ones: the client drives the machine list, the
' machine drives the model, and the model plus the order type enable the part selector.
' Main_PreSave should be called before Main_Save, which stores the returned ID so that later saves
' and refreshes use that row.
Option Explicit On
Imports System.Linq
Imports MIRELIA.Common
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports SalesOrderLineSilo = MIRELIA.Common.DAL.Silos.SalesOrderLine
Imports SalesOrderSilo = MIRELIA.Common.DAL.Silos.SalesOrder
Imports DeliveryOptionSilo = MIRELIA.Common.DAL.Silos.DeliveryOption

Namespace SalesOrderLine.Editor
''' <summary>
''' Keeps no field values of its own apart from IsDirty; it reads and writes the Fields of the
''' configuration given to the constructor, so it must share that configuration with the editor.
''' </summary>
Public Class DataBinder

  Private ReadOnly _cfg As Configuration

  ''' <summary>
  ''' This class only clears the flag: after a refresh that completes and after a successful save.
  ''' </summary>
  Public Property IsDirty As Boolean = False

  Public Sub New(ByVal configuration As Configuration)
    _cfg = configuration
    IsDirty = False
  End Sub


  ''' <summary>
  ''' With no line ID the cached row is cleared, and every later read in RefreshControls is skipped
  ''' by its ID check. Otherwise the row is fetched, and a ScreenDataException is thrown if the call
  ''' fails or the result is not a single row; the second flag is True only for the row-count case.
  ''' </summary>
  Private Sub LoadScreenData()
    With _cfg.Fields
      If .SalesOrderLineID Is Nothing Then
        SCREENDATA.CacheItem = Nothing
      Else
        Dim item As CacheItem = APSV.DataLayer.SalesOrderLine.[Get](.SalesOrderLineID)
        If Not item.Success Then Throw New ScreenDataException(item, False, False)
        If Not item.IsSingleRow Then Throw New ScreenDataException(item, True, False)
        SCREENDATA.CacheItem = item
      End If

    End With
  End Sub

  Public Sub RefreshControls()
    With _cfg.Fields
      ' Events stay suppressed while controls are filled, so value changes made here do not run
      ' change handlers; the Finally block turns them back on even when a lookup throws.
      Settings.WFSV.IsSuppressEvents = True
      Try

      ' On first load only, every field is cleared and the line ID comes from the spawn
      ' parameters. Later refreshes keep the current ID, such as the one set by Main_Save, so they
      ' reload that saved row.
      If Not _cfg.IsInitialised Then
        .IsConfirmedOrder = False
        .SalesOrderID = Nothing
        .SalesOrderLineID = Nothing
        .CustomerLinePriceTextBox.Value = Nothing
        .CustomerUnitPriceTextBox.Value = Nothing
        .DeliveryOptionIDComboBox.SelectedValue = Nothing
        .QuantityTextBox.Value = Nothing
        .SupplierID = Nothing
        .SupplierLinePriceTextBox.Value = Nothing
        .SupplierUnitPriceTextBox.Value = Nothing
        .ClientID = Nothing
        .OrderTypeID = Nothing
        .HasSalesOrderLine = False
        .MachineIDComboBox.SelectedValue = Nothing
        .MachineModelID = Nothing
        .PartID = Nothing
        .SalesOrderLineID = _cfg.SpawnParameters.SalesOrderLineID
      End If

      ' Must run after the ID is settled and before any field is read, because every read below
      ' uses SCREENDATA.CacheItem.
      LoadScreenData()

      ' The abort path returns before IsDirty is reset; the Finally block still runs as well.
      If _cfg.IsAbortAndClose Then
        Settings.WFSV.IsSuppressEvents = False
        Return
      End If


      If .SalesOrderLineID IsNot Nothing Then
        .IsConfirmedOrder = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SalesOrderLineSilo.Fields.ISCONFIRMEDORDER, True)
      End If

      ' A new line defaults to unconfirmed on first load only; on later refreshes without an ID
      ' the previous value is kept.
      If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then
        .IsConfirmedOrder = False
      End If


      'START SalesOrder.SalesOrderID
      If .SalesOrderLineID IsNot Nothing Then
        .SalesOrderID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrderLineSilo.Fields.SALESORDERID, True)
      End If

      ' A new line takes its parent order from the spawn parameters, again only on first load.
      If .SalesOrderLineID Is Nothing AndAlso Not _cfg.IsInitialised Then
        .SalesOrderID = _cfg.SpawnParameters.SalesOrderID
      End If

      'FINISH SalesOrder.SalesOrderID

      'START SalesOrderLine.CustomerLinePrice
      If .SalesOrderLineID IsNot Nothing Then
        .CustomerLinePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SalesOrderLineSilo.Fields.CUSTOMERLINEPRICE, True)
      End If


      'FINISH SalesOrderLine.CustomerLinePrice
      'START SalesOrderLine.CustomerUnitPrice
      If .SalesOrderLineID IsNot Nothing Then
        .CustomerUnitPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SalesOrderLineSilo.Fields.CUSTOMERUNITPRICE, True)
      End If


      ' For a new line on first load the text box was just cleared, so InitialisePriceFields runs
      ' only when a value is still present, as on a later refresh without an ID. A returned
      ' message is shown, and the refresh carries on.
      If .SalesOrderLineID Is Nothing Then
        If .CustomerUnitPriceTextBox.Value IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.InitialisePriceFields(.CustomerUnitPriceTextBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If


      End If

      'FINISH SalesOrderLine.CustomerUnitPrice

      'START DeliveryOption.DeliveryOptionID
      SCREENDATA.DeliveryOptionIDComboBox_CACHEITEM = APSV.DataLayer.DeliveryOption.Get(.SalesOrderLineID Is Nothing)
      ' The list is fetched with a flag that is True for a new line. The combo is filled before
      ' SelectedValue is set, so the saved ID can match an item.
      If Not SCREENDATA.DeliveryOptionIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.DeliveryOptionIDComboBox_CACHEITEM, False, False)
      .DeliveryOptionIDComboBox.Initialize(SCREENDATA.DeliveryOptionIDComboBox_CACHEITEM.Data, DeliveryOptionSilo.Fields.DELIVERYOPTIONID, DeliveryOptionSilo.Fields.DELIVERYOPTIONNAME)

      If .SalesOrderLineID IsNot Nothing Then
        .DeliveryOptionIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrderLineSilo.Fields.DELIVERYOPTIONID, True)
      End If


      'FINISH DeliveryOption.DeliveryOptionID


      'START SalesOrderLine.Quantity
      If .SalesOrderLineID IsNot Nothing Then
        .QuantityTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrderLineSilo.Fields.QUANTITY, True)
      End If


      If .SalesOrderLineID Is Nothing Then
        If .QuantityTextBox.Value IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.InitialisePriceFields(.QuantityTextBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If


      End If

      'FINISH SalesOrderLine.Quantity

      'START Supplier.SupplierID
      If .SalesOrderLineID IsNot Nothing Then
        .SupplierID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrderLineSilo.Fields.SUPPLIERID, True)
      End If

      ' Called after SupplierID is set, because the display text is looked up from that ID.
      SupplierIDSelector_SetDisplayValue()

      'END Supplier.SupplierID

      'START SalesOrderLine.SupplierLinePrice
      If .SalesOrderLineID IsNot Nothing Then
        .SupplierLinePriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SalesOrderLineSilo.Fields.SUPPLIERLINEPRICE, True)
      End If


      'FINISH SalesOrderLine.SupplierLinePrice
      'START SalesOrderLine.SupplierUnitPrice
      If .SalesOrderLineID IsNot Nothing Then
        .SupplierUnitPriceTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SalesOrderLineSilo.Fields.SUPPLIERUNITPRICE, True)
      End If


      If .SalesOrderLineID Is Nothing Then
        If .SupplierUnitPriceTextBox.Value IsNot Nothing Then
          _cfg.CustomMethodResult = _cfg.CustomMethods.InitialisePriceFields(.SupplierUnitPriceTextBox, Nothing)
          If _cfg.CustomMethodResult.HasMessage Then
            MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
          End If
        End If


      End If

      'FINISH SalesOrderLine.SupplierUnitPrice

      'START Client.ClientID
      If .SalesOrderLineID IsNot Nothing Then
        .ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrderLineSilo.Fields.CLIENTID, True)
      End If

      ' For a new line with a known parent order, the client comes from the sales order record;
      ' the same record is fetched again for the order type and HasSalesOrderLine.
      If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then
        .ClientID = DirectCast(APSV.DataLayer.SalesOrder.[Get](.SalesOrderID), CacheItem).GetSingleValue(Of Integer?)(SalesOrderSilo.Fields.CLIENTID, True)
      End If


      'FINISH Client.ClientID
      'START OrderType.OrderTypeID
      If .SalesOrderLineID IsNot Nothing Then
        .OrderTypeID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrderLineSilo.Fields.ORDERTYPEID, True)
      End If

      If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then
        .OrderTypeID = DirectCast(APSV.DataLayer.SalesOrder.[Get](.SalesOrderID), CacheItem).GetSingleValue(Of Integer?)(SalesOrderSilo.Fields.ORDERTYPEID, True)
      End If

      'FINISH OrderType.OrderTypeID

      'START SalesOrderLine.HasSalesOrderLine
      If .SalesOrderLineID Is Nothing AndAlso .SalesOrderID IsNot Nothing Then
        .HasSalesOrderLine = DirectCast(APSV.DataLayer.SalesOrder.[Get](.SalesOrderID), CacheItem).GetSingleValue(Of Boolean)(SalesOrderSilo.Fields.HASSALESORDERLINE, True)
      End If

      'FINISH SalesOrderLine.HasSalesOrderLine


      'START Machine.MachineID
      If .ClientID IsNot Nothing Then
        .MachineIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
        SCREENDATA.MachineIDComboBox_CACHEITEM = APSV.DataLayer.Machine_SimpleList.[Get](.ClientID, True, Nothing, Nothing)
        If Not SCREENDATA.MachineIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.MachineIDComboBox_CACHEITEM, False, False)
        .MachineIDComboBox.Initialize(SCREENDATA.MachineIDComboBox_CACHEITEM.Data, Machine_SimpleList.Fields.MACHINEID, Machine_SimpleList.Fields.MACHINEFULLNAME)
      Else
        .MachineIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
      End If

      If .SalesOrderLineID IsNot Nothing Then
        .MachineIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrderLineSilo.Fields.MACHINEID, True)
      End If


      'FINISH Machine.MachineID
      'START MachineModel.MachineModelID
      If .SalesOrderLineID IsNot Nothing Then
        .MachineModelID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrderLineSilo.Fields.MACHINEMODELID, True)
      End If

      ' For a new line the model is read from the list row of the machine now selected, so this
      ' depends on the combo filled above.
      If .SalesOrderLineID Is Nothing AndAlso .MachineIDComboBox.SelectedValue IsNot Nothing Then
        .MachineModelID = APSV.DataLayer.Machine_SimpleList.[Get](Nothing, False, .MachineIDComboBox.SelectedValue, Nothing).GetSingleValue(Of Integer?)(Machine_SimpleList.Fields.MACHINEMODELID, True)
      End If

      'FINISH MachineModel.MachineModelID


      'START Part.PartID
      If .MachineModelID IsNot Nothing And .OrderTypeID IsNot Nothing Then
        .PartIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Enabled
      Else
        .PartIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
      End If

      If .SalesOrderLineID IsNot Nothing Then
        .PartID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SalesOrderLineSilo.Fields.PARTID, True)
      End If
      PartIDSelector_SetDisplayValue()
      'END Part.PartID

      Finally
        Settings.WFSV.IsSuppressEvents = False
      End Try
      ' Reached only when the refresh finishes without an exception.
      IsDirty = False

    End With
  End Sub

  Public Sub SetControlInitialValues()

  End Sub

  ''' <summary>
  ''' A null ID, or a search that returns no rows, leaves the selector blank; otherwise it shows the
  ''' first row's supplier name.
  ''' </summary>
  Public Sub SupplierIDSelector_SetDisplayValue()
    With _cfg.Fields
      If .SupplierID Is Nothing Then
        .SupplierIDSelector.Value = Nothing
        Return
      End If

      Dim table As DataTable = APSV.DataLayer.Supplier_Search.[Get](Nothing, .SupplierID).Data

      If GeneralHelpers.IsNotEmpty(table) Then
        .SupplierIDSelector.Value = table.Rows(0).Field(Of String)(Supplier_Search.Fields.SUPPLIERNAME).ToString()
      Else
        .SupplierIDSelector.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Works the same way as the supplier lookup, showing the first row's combined part name and
  ''' code.
  ''' </summary>
  Public Sub PartIDSelector_SetDisplayValue()
    With _cfg.Fields
      If .PartID Is Nothing Then
        .PartIDSelector.Value = Nothing
        Return
      End If

      Dim table As DataTable = APSV.DataLayer.Part_Search.Get(Nothing, Nothing, Nothing, .PartID, False).Data

      If GeneralHelpers.IsNotEmpty(table) Then
        .PartIDSelector.Value = table.Rows(0).Field(Of String)(Part_Search.Fields.PARTNAMEANDCODE).ToString()
      Else
        .PartIDSelector.Value = Nothing
      End If
    End With
  End Sub

  ''' <summary>
  ''' Collects every value below its text box's minimum and shows them all in one message, one per
  ''' line; empty values pass. E.g. Quantity 0 with a minimum of 1 adds "* Quantity is less than the
  ''' minimum value (1)", and the function returns False.
  ''' </summary>
  Public Function Main_PreSave() As Boolean
    With _cfg.Fields
      Dim list As New List(Of String)
      If .CustomerUnitPriceTextBox.Value IsNot Nothing AndAlso .CustomerUnitPriceTextBox.Value < .CustomerUnitPriceTextBox.MinValue Then
        list.Add($"* Customer Unit Price is less than the minimum value ({ .CustomerUnitPriceTextBox.MinValue})")
      End If
      If .QuantityTextBox.Value IsNot Nothing AndAlso .QuantityTextBox.Value < .QuantityTextBox.MinValue Then
        list.Add($"* Quantity is less than the minimum value ({ .QuantityTextBox.MinValue})")
      End If
      If .SupplierUnitPriceTextBox.Value IsNot Nothing AndAlso .SupplierUnitPriceTextBox.Value < .SupplierUnitPriceTextBox.MinValue Then
        list.Add($"* Supplier Unit Price is less than the minimum value ({ .SupplierUnitPriceTextBox.MinValue})")
      End If

      If list.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(vbCrLf, list), False)
      Return list.Count = 0

    End With
  End Function

  ''' <summary>
  ''' Sends every field in one call, with a null SalesOrderLineID for a new line. On success the
  ''' returned value becomes the ID, so the next save and refresh target that row.
  ''' </summary>
  Public Function Main_Save() As Boolean
    With _cfg.Fields


      'SAVE THE DATA 
      Dim result As ProcResult =
        APSV.DataLayer.SalesOrderLine.Save(DirectCast(.CustomerLinePriceTextBox.Value, Decimal?), DirectCast(.CustomerUnitPriceTextBox.Value, Decimal?), .DeliveryOptionIDComboBox.SelectedValue, .MachineIDComboBox.SelectedValue, .OrderTypeID, .PartID, DirectCast(.QuantityTextBox.Value, Integer?), .SalesOrderID, .SalesOrderLineID, .SupplierID, DirectCast(.SupplierLinePriceTextBox.Value, Decimal?), DirectCast(.SupplierUnitPriceTextBox.Value, Decimal?))

      'SAVE WAS SUCCESSFUL 
      If result.Success Then
        .SalesOrderLineID = result.ReturnValue

        IsDirty = False
      Else
        '------------------------------------------------------------------
        'SAVE WAS NOT SUCCESSFUL. 
        '
        'IF THE ERROR WAS NOT A DATABASE VALIDATION MESSAGE, THEN DEVELOPER 
        ' INTERVENTION IS REQUIRED. USE ProcResult.UserErrorMessage()
        ' TO DISPLAY THE ERROR IF ITS A DB VALIDATION, OR A GENERIC 
        ' MESSAGE IF IT IS AN APPLICATION ERROR. 
        '------------------------------------------------------------------
        If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
        ' The user message is shown for every failure; only failures that are not validation
        ' errors are also logged.
        MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
      End If

      ' Recorded whether or not the save succeeded, so the caller can react to a row-version
      ' validation result.
      _cfg.HasRowVersionValidation = result.HasRowVersionValidation
      Return result.Success
    End With
  End Function

  ''' <summary>
  ''' Returns True on success. On failure it logs errors that are not validation errors, shows the
  ''' user message and returns False; the field values, including the ID, are left as they were.
  ''' </summary>
  Public Function Delete() As Boolean
    Dim result As ProcResult = APSV.DataLayer.SalesOrderLine.Delete(_cfg.Fields.SalesOrderLineID)
    If result.Success Then Return True
    If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
    MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
    Return False
  End Function

End Class
End Namespace
