' Moves a sales order's values between the Fields object held by the shared Configuration and the
' data layer. RefreshControls fills the fields from SCREENDATA.CacheItem when the order has an ID,
' or with spawn defaults for a new order on first show. It also reloads the order-type combo and
' the client selector text. Main_PreSave gathers validation messages and Main_Save writes every
' field back through SalesOrder.Save, storing the returned ID. IsDirty is cleared after a
' completed refresh and after a successful save.
Option Explicit On
Option Infer Off
Option Strict On

Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Helpers
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Structures
Imports SilosNS = MIRELIA.Common.DAL.Silos
Imports EPPLUS = OfficeOpenXml


Namespace SalesOrder.Editor

    Public Class DataBinder

#Region "Vars..."
        ''' <summary>
        ''' Shared configuration: supplies Fields, IsInitialised, IsAbortAndClose and
        ''' SpawnParameters, and receives HasRowVersionValidation after each save.
        ''' </summary>
        ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Cleared by the constructor, by a completed RefreshControls and by a successful
        ''' Main_Save; nothing in this class sets it True.
        ''' </summary>
        Property IsDirty As Boolean = False
#End Region

#Region "New..."
        Public Sub New(configuration As Configuration)
            Me._cfg = configuration
            Me.IsDirty = False
        End Sub
#End Region

#Region "Refresh and Populate Controls..."
        Private Sub LoadScreenData()
        End Sub

        ''' <summary>
        ''' Loads the fields in three stages: a reset when IsInitialised is False, LoadScreenData,
        ''' then per-field loading from the cache. For a new order on first show (no SalesOrderID,
        ''' IsInitialised False), OrderDateTime becomes APSV.SysDateTime and ClientID and
        ''' OrderTypeID come from SpawnParameters. On a later refresh with no ID, the guards skip
        ''' every assignment, so values already entered stay as they are.
        ''' </summary>
        Public Sub RefreshControls()

            ' Local reference to the shared Fields; setting it to Nothing at the end clears only
            ' this variable, not the configuration's object.
            Dim FIELDS As Fields = Me._cfg.Fields
            ' Set before any field is touched and cleared in the Finally block, so the flag is
            ' reset even if a data-layer call below throws.
            Settings.WFSV.IsSuppressEvents = True
            Try

            ' Runs only before the screen is initialised; a refresh after a save keeps the current
            ' values and only overwrites those the cache supplies.
            If Me._cfg.IsInitialised = False Then
                '...Control processing that should only be done when screen is initially shown:
                FIELDS.ActualDeliveryDate = Nothing
                FIELDS.ActualExchangeReturnDate = Nothing
                FIELDS.CancelledByUID = Nothing
                FIELDS.CancelledDateTime = Nothing
                FIELDS.ConfirmedByUID = Nothing
                FIELDS.ConfirmedDateTime = Nothing
                FIELDS.CustomerOrderNo = Nothing
                FIELDS.DeliveryTotal = Nothing
                FIELDS.DiscountPercent = Nothing
                FIELDS.GoodsTotal = Nothing
                FIELDS.InvoicingInstructions = Nothing
                FIELDS.IsServiceExchange = False
                FIELDS.LegacyOrderNumber = Nothing
                FIELDS.OrderDateTime = Nothing
                FIELDS.OrderNo = Nothing
                FIELDS.OrderTotal = Nothing
                FIELDS.ProfitTotal = Nothing
                FIELDS.QuotedByUID = Nothing
                FIELDS.QuotedDate = Nothing
                FIELDS.RequestedByContactID = Nothing
                FIELDS.RequisitionByUID = Nothing
                FIELDS.RequisitionDate = Nothing
                FIELDS.SalesOrderID = Nothing
                FIELDS.ScheduledDeliveryDate = Nothing
                FIELDS.ScheduledExchangeReturnDate = Nothing
                FIELDS.SpecialInstructions = Nothing
                FIELDS.SupplierPriceTotal = Nothing
                FIELDS.ClientID = Nothing
                FIELDS.OrderTypeIDComboBox.SelectedValue = Nothing
            End If

            '...Control processing that always needs to be redone when screen is shown (including after a save):
            LoadScreenData()

            ' On abort, the cache is not read. Exit Sub still runs the Finally block, but it skips
            ' the IsDirty reset after End Try.
            If Me._cfg.IsAbortAndClose Then
                Settings.WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            ' Every cache read is guarded by SalesOrderID.HasValue, so a new unsaved order never
            ' reads SCREENDATA.CacheItem.
            If FIELDS.SalesOrderID.HasValue Then FIELDS.ActualDeliveryDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(SilosNS.SalesOrder.Fields.ActualDeliveryDate, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.ActualExchangeReturnDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(SilosNS.SalesOrder.Fields.ActualExchangeReturnDate, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.CancelledByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SilosNS.SalesOrder.Fields.CancelledByUID, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.CancelledDateTime = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(SilosNS.SalesOrder.Fields.CancelledDateTime, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.ConfirmedByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SilosNS.SalesOrder.Fields.ConfirmedByUID, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.ConfirmedDateTime = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(SilosNS.SalesOrder.Fields.ConfirmedDateTime, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.CustomerOrderNo = SCREENDATA.CacheItem.GetSingleValue(Of String)(SilosNS.SalesOrder.Fields.CustomerOrderNo, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.DeliveryTotal = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SilosNS.SalesOrder.Fields.DeliveryTotal, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.DiscountPercent = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SilosNS.SalesOrder.Fields.DiscountPercent, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.GoodsTotal = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SilosNS.SalesOrder.Fields.GoodsTotal, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.InvoicingInstructions = SCREENDATA.CacheItem.GetSingleValue(Of String)(SilosNS.SalesOrder.Fields.InvoicingInstructions, True)
            ' Read as a non-nullable Boolean, unlike the other fields, which use nullable types or
            ' String.
            If FIELDS.SalesOrderID.HasValue Then FIELDS.IsServiceExchange = SCREENDATA.CacheItem.GetSingleValue(Of Boolean)(SilosNS.SalesOrder.Fields.IsServiceExchange, True)
            ' A new order gets False only on first show, which repeats the reset done above.
            If FIELDS.SalesOrderID.HasValue = False Then If Me._cfg.IsInitialised = False Then FIELDS.IsServiceExchange = False
            If FIELDS.SalesOrderID.HasValue Then FIELDS.LegacyOrderNumber = SCREENDATA.CacheItem.GetSingleValue(Of String)(SilosNS.SalesOrder.Fields.LegacyOrderNumber, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.OrderDateTime = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(SilosNS.SalesOrder.Fields.OrderDateTime, True)
            ' New orders are stamped with the system date and time once, on first show; later
            ' refreshes keep whatever value is then in the field.
            If FIELDS.SalesOrderID.HasValue = False Then If Me._cfg.IsInitialised = False Then FIELDS.OrderDateTime = Helpers.APSV.SysDateTime
            If FIELDS.SalesOrderID.HasValue Then FIELDS.OrderNo = SCREENDATA.CacheItem.GetSingleValue(Of String)(SilosNS.SalesOrder.Fields.OrderNo, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.OrderTotal = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SilosNS.SalesOrder.Fields.OrderTotal, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.ProfitTotal = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SilosNS.SalesOrder.Fields.ProfitTotal, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.QuotedByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SilosNS.SalesOrder.Fields.QuotedByUID, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.QuotedDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(SilosNS.SalesOrder.Fields.QuotedDate, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.RequestedByContactID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SilosNS.SalesOrder.Fields.RequestedByContactID, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.RequisitionByUID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SilosNS.SalesOrder.Fields.RequisitionByUID, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.RequisitionDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(SilosNS.SalesOrder.Fields.RequisitionDate, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.ScheduledDeliveryDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(SilosNS.SalesOrder.Fields.ScheduledDeliveryDate, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.ScheduledExchangeReturnDate = SCREENDATA.CacheItem.GetSingleValue(Of Date?)(SilosNS.SalesOrder.Fields.ScheduledExchangeReturnDate, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.SpecialInstructions = SCREENDATA.CacheItem.GetSingleValue(Of String)(SilosNS.SalesOrder.Fields.SpecialInstructions, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.SupplierPriceTotal = SCREENDATA.CacheItem.GetSingleValue(Of Decimal?)(SilosNS.SalesOrder.Fields.SupplierPriceTotal, True)
            If FIELDS.SalesOrderID.HasValue Then FIELDS.ClientID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SilosNS.SalesOrder.Fields.ClientID, True)
            ' The spawn ClientID must be set before the next call, because the selector text is
            ' looked up from FIELDS.ClientID.
            If FIELDS.SalesOrderID.HasValue = False Then If Me._cfg.IsInitialised = False Then FIELDS.ClientID = Me._cfg.SpawnParameters.ClientID
            ClientIDSelector_SetDisplayValue()
            ' The order-type list is fetched from the data layer on every refresh, not only on
            ' first show. A failed fetch throws ScreenDataException, and the Finally block still
            ' clears the suppression flag.
            SCREENDATA.OrderTypeIDComboBox_CACHEITEM = Helpers.APSV.DataLayer.OrderType.Get(False, Nothing)
            If SCREENDATA.OrderTypeIDComboBox_CACHEITEM.Success = False Then Throw New ScreenDataException(SCREENDATA.OrderTypeIDComboBox_CACHEITEM, False, False)
            ' The list is loaded before any selection is made, passing the OrderTypeID and
            ' OrderTypeName columns along with the fetched table.
            FIELDS.OrderTypeIDComboBox.Initialize(SCREENDATA.OrderTypeIDComboBox_CACHEITEM.Data, SilosNS.OrderType.Fields.OrderTypeID, SilosNS.OrderType.Fields.OrderTypeName)
            ' The selection is applied only after Initialize, whether it comes from the cache or
            ' from SpawnParameters.
            If FIELDS.SalesOrderID.HasValue Then FIELDS.OrderTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(SilosNS.SalesOrder.Fields.OrderTypeID, True)
            If FIELDS.SalesOrderID.HasValue = False Then If Me._cfg.IsInitialised = False Then FIELDS.OrderTypeIDComboBox.SelectedValue = Me._cfg.SpawnParameters.OrderTypeID

            Finally
                Settings.WFSV.IsSuppressEvents = False
            End Try
            ' Reached only when no exception occurred and the abort path was not taken.
            Me.IsDirty = False

            FIELDS = Nothing

        End Sub

        Public Sub SetControlInitialValues()
        End Sub

#End Region

#Region "Data Selector..."
        ''' <summary>
        ''' Shows the client name for FIELDS.ClientID. It calls Client_Search with that ID and takes
        ''' ClientName from the first row. With no ID or an empty result the selector is cleared,
        ''' and a failed search throws ScreenDataException.
        ''' </summary>
        Public Sub ClientIDSelector_SetDisplayValue()

            Dim FIELDS As Fields = Me._cfg.Fields

            If FIELDS.ClientID.HasValue Then
                Dim clientResult As Framework.CacheItem = Helpers.APSV.DataLayer.Client_Search.Get(Nothing, FIELDS.ClientID)
                If clientResult.Success = False Then Throw New ScreenDataException(clientResult)
                Dim DT As DataTable = clientResult.Data
                If GeneralHelpers.IsNotEmpty(DT) Then
                    FIELDS.ClientIDSelector.Value = DT.Rows(0).Field(Of String)(SilosNS.Client_Search.Fields.ClientName).ToString
                Else
                    FIELDS.ClientIDSelector.Value = Nothing
                End If
            Else
                FIELDS.ClientIDSelector.Value = Nothing
            End If

            FIELDS = Nothing

        End Sub

#End Region

#Region "Pre Save and Save Processing..."
        ''' <summary>
        ''' Joins all collected messages with CRLF into one message box and returns True only when
        ''' the list is empty, letting the caller go on to Main_Save.
        ''' </summary>
        Public Function Main_PreSave() As Boolean

            Dim FIELDS As Fields = Me._cfg.Fields

            Dim VC As New List(Of String)
            If VC.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, VC), False)
            End If

            Return (VC.Count = 0)

        End Function


        ''' <summary>
        ''' Sends every field to SalesOrder.Save, with the combo's SelectedValue as the order type.
        ''' IsServiceExchange must hold a value, because its .Value is read directly. A success
        ''' returns True; a failure shows the user error message and returns False.
        ''' </summary>
        Public Function Main_Save() As Boolean

            Dim FIELDS As Fields = Me._cfg.Fields

            Dim PR As Framework.ProcResult = Helpers.APSV.DataLayer.SalesOrder.Save(FIELDS.ActualDeliveryDate, FIELDS.ActualExchangeReturnDate, FIELDS.CustomerOrderNo, FIELDS.DeliveryTotal, FIELDS.InvoicingInstructions, FIELDS.IsServiceExchange.Value, FIELDS.OrderDateTime, FIELDS.OrderNo, FIELDS.OrderTypeIDComboBox.SelectedValue, FIELDS.RequestedByContactID, FIELDS.SalesOrderID, FIELDS.ScheduledDeliveryDate, FIELDS.ScheduledExchangeReturnDate, FIELDS.SpecialInstructions, FIELDS.ClientID, FIELDS.CancelledByUID, FIELDS.CancelledDateTime, FIELDS.ConfirmedByUID, FIELDS.ConfirmedDateTime, FIELDS.DiscountPercent, FIELDS.GoodsTotal, FIELDS.LegacyOrderNumber, FIELDS.OrderTotal, FIELDS.ProfitTotal, FIELDS.QuotedByUID, FIELDS.QuotedDate, FIELDS.RequisitionByUID, FIELDS.RequisitionDate, FIELDS.SupplierPriceTotal)

            If PR.Success Then
                ' The returned ID replaces SalesOrderID, so a newly created order counts as
                ' existing on the next RefreshControls and its fields are read from the cache.
                FIELDS.SalesOrderID = PR.ReturnValue
                '...No code required here (until combos and other controls can refresh themselves and their sources independantly of one another and without going back to the database).
                Me.IsDirty = False
            Else
                ' Only failures that are not validation failures are logged; validation failures
                ' are just shown to the user below.
                If PR.IsNotValidation Then MainForm.LogScreenProcResultError(PR, "C:\ProjectsSVN\MIRELIA\MIRELIA.Main\Screens\Gen\SalesOrder\SalesOrder.Editor\DataBinder.vb", "Main_Save")
                MessageBoxHelper.ShowOK(PR.UserErrorMessage(Nothing, Nothing), False)
            End If

            ' Copied whether or not the save succeeded, so the caller can inspect the row-version
            ' outcome in either case.
            Me._cfg.HasRowVersionValidation = PR.HasRowVersionValidation

            Return PR.Success

        End Function
#End Region

    End Class

End Namespace
