' Connects the sales order details screen's controls to its logic. The constructor reads each
' control from config.Fields and subscribes a method of config.BusinessLogic to one of that
' control's events, so every click, tab change, text edit, date change, check toggle and combo
' selection goes straight from the control into BusinessLogic. The controller keeps no state and
' no reference to config once construction ends, so the event subscriptions alone tie the two
' objects together. Both config.Fields and config.BusinessLogic must be set before the constructor
' runs, because every line reads them and a Nothing value would throw part way through the wiring.
Namespace SalesOrder.Details
''' <summary>
''' Has no members beyond the constructor, so creating an instance is the whole act of wiring.
''' Discarding the instance afterward does not undo the subscriptions, because they are held in the
''' controls' event lists.
''' </summary>
Public Class Controller
    ''' <summary>
    ''' Calling this twice with the same config attaches each handler twice, and each event would
    ''' then run its BusinessLogic method twice. Build one Controller per screen.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        ' config is evaluated once for the With block, but .Fields and .BusinessLogic are read
        ' again on each AddHandler line. Each AddressOf binds its delegate to the BusinessLogic
        ' object that is current at that moment, so replacing config.BusinessLogic later leaves
        ' the existing handlers on the old object.
        With config
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
            ' The main and machine sections have separate save handlers, so each section's save
            ' logic can be changed without affecting the other.
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.MachineSaveButton.Click, AddressOf .BusinessLogic.MachineSaveButton_Click
            ' MachineCancelButton reuses CancelButton_Click, the same method wired to
            ' MainCancelButton, so any change to that method affects both cancel buttons.
            AddHandler .Fields.MachineCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.AddSalesOrderButton.Click, AddressOf .BusinessLogic.ADDSALESORDERBUTTON_Click
            AddHandler .Fields.CancelSalesOrderButton.Click, AddressOf .BusinessLogic.CancelSalesOrderButton_Click
            AddHandler .Fields.ConfirmSalesOrderButton.Click, AddressOf .BusinessLogic.ConfirmSalesOrderButton_Click
            AddHandler .Fields.IssueRequisitionButton.Click, AddressOf .BusinessLogic.IssueRequisitionButton_Click
            AddHandler .Fields.IssueQuotationButton.Click, AddressOf .BusinessLogic.IssueQuotationButton_Click
            AddHandler .Fields.Machine_EditSupplierButton.Click, AddressOf .BusinessLogic.MACHINE_EDITSUPPLIERBUTTON_Click
            AddHandler .Fields.SalesOrderLine_AddSalesOrderLineButton.Click, AddressOf .BusinessLogic.SALESORDERLINE_ADDSALESORDERLINEBUTTON_Click
            ' The grid has two entry points: ButtonClick for a button inside a row and
            ' RowDoubleClick for the row itself. Both must be kept if either action is still meant
            ' to work.
            AddHandler .Fields.SalesOrderLineGrid.ButtonClick, AddressOf .BusinessLogic.SalesOrderLineGrid_ButtonClick
            AddHandler .Fields.SalesOrderLineGrid.RowDoubleClick, AddressOf .BusinessLogic.SalesOrderLineGrid_RowDoubleClick
            AddHandler .Fields.ActualDeliveryDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ActualDeliveryDateDatePicker_ValueChanged
            AddHandler .Fields.ActualExchangeReturnDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ActualExchangeReturnDateDatePicker_ValueChanged
            AddHandler .Fields.CustomerOrderNoTextBox.TextChanged, AddressOf .BusinessLogic.CustomerOrderNoTextBox_TextChanged
            AddHandler .Fields.DeliveryTotalTextBox.TextChanged, AddressOf .BusinessLogic.DeliveryTotalTextBox_TextChanged
            AddHandler .Fields.InvoicingInstructionsTextBox.TextChanged, AddressOf .BusinessLogic.InvoicingInstructionsTextBox_TextChanged
            AddHandler .Fields.IsServiceExchangeCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsServiceExchangeCheckBox_ToggleStateChanged
            AddHandler .Fields.OrderDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.OrderDateTimeDateTimePicker_ValueChanged
            AddHandler .Fields.OrderNoTextBox.TextChanged, AddressOf .BusinessLogic.OrderNoTextBox_TextChanged
            AddHandler .Fields.ScheduledDeliveryDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledDeliveryDateDatePicker_ValueChanged
            AddHandler .Fields.ScheduledExchangeReturnDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ScheduledExchangeReturnDateDatePicker_ValueChanged
            AddHandler .Fields.SpecialInstructionsTextBox.TextChanged, AddressOf .BusinessLogic.SpecialInstructionsTextBox_TextChanged
            AddHandler .Fields.RequestedByContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RequestedByContactIDComboBox_SelectedValueChanged
            AddHandler .Fields.DefaultEngineerUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DefaultEngineerUIDComboBox_SelectedValueChanged
            AddHandler .Fields.DeliveryOptionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.DeliveryOptionIDComboBox_SelectedValueChanged
            AddHandler .Fields.InstallationPackTextBox.TextChanged, AddressOf .BusinessLogic.InstallationPackTextBox_TextChanged
            AddHandler .Fields.InstallationPackSentDateDatePicker.ValueChanged, AddressOf .BusinessLogic.InstallationPackSentDateDatePicker_ValueChanged
            AddHandler .Fields.MachineControlSystemIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineControlSystemIDComboBox_SelectedValueChanged
            AddHandler .Fields.MachineCustomerPriceTextBox.TextChanged, AddressOf .BusinessLogic.MachineCustomerPriceTextBox_TextChanged
            AddHandler .Fields.MachineDiscountPercentTextBox.TextChanged, AddressOf .BusinessLogic.MachineDiscountPercentTextBox_TextChanged
            AddHandler .Fields.MachineRangeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineRangeIDComboBox_SelectedValueChanged
            AddHandler .Fields.MachineSupplierPriceTextBox.TextChanged, AddressOf .BusinessLogic.MachineSupplierPriceTextBox_TextChanged
            AddHandler .Fields.MazakPOTextBox.TextChanged, AddressOf .BusinessLogic.MazakPOTextBox_TextChanged
            AddHandler .Fields.SerialNoTextBox.TextChanged, AddressOf .BusinessLogic.SerialNoTextBox_TextChanged
            AddHandler .Fields.SpecificationDetailsTextBox.TextChanged, AddressOf .BusinessLogic.SpecificationDetailsTextBox_TextChanged
            ' The supplier selector raises TextChanged for typed input, while its companion button
            ' has its own Click handler. Both paths reach BusinessLogic separately.
            AddHandler .Fields.SupplierIDSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDSelector_TextChanged
            AddHandler .Fields.SupplierIDSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDSelectorButton_Click
            AddHandler .Fields.WarrantyEndDateDatePicker.ValueChanged, AddressOf .BusinessLogic.WarrantyEndDateDatePicker_ValueChanged
            AddHandler .Fields.WarrantyPeriodTextBox.TextChanged, AddressOf .BusinessLogic.WarrantyPeriodTextBox_TextChanged
            ' WarrantyPeriodTextBox is wired to both TextChanged, which fires on every edit, and
            ' Validated, which fires only after the control passes validation as focus leaves.
            ' Removing either subscription drops that stage.
            AddHandler .Fields.WarrantyPeriodTextBox.Validated, AddressOf .BusinessLogic.WarrantyPeriodTextBox_Validated
            AddHandler .Fields.WarrantyStartDateDatePicker.ValueChanged, AddressOf .BusinessLogic.WarrantyStartDateDatePicker_ValueChanged
            ' The warranty start date picker also has this ValueChanged plus Validated pair, so
            ' BusinessLogic hears about both each change and the completed edit.
            AddHandler .Fields.WarrantyStartDateDatePicker.Validated, AddressOf .BusinessLogic.WarrantyStartDateDatePicker_Validated
            AddHandler .Fields.MachineModelIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineModelIDComboBox_SelectedValueChanged
            AddHandler .Fields.SaleTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SaleTypeIDComboBox_SelectedValueChanged
        End With
    End Sub
End Class
End Namespace
