' Defines the controls and record values for a sales order details screen, and implements the
' framework's IFields contract. Property initializers build each label, input, button and tab with
' its caption, size, format and value range. The constructor then runs in a fixed order. It gives
' every control a security group and a design permission, defines the order-line grid columns as
' shared properties of a nested structure, builds the grid from that structure, and groups the
' three tabs into a strip. The plain nullable properties hold keys, dates and flags of the loaded
' order that no control displays.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Settings
Imports CloudStreet.WinForms.Security.PermissionType
Imports CloudStreet.WinForms.Layout
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base

Namespace SalesOrder.Details

  ''' <summary>
  ''' Holds no logic besides the constructor. VB runs every property initializer before the
  ''' constructor body, so each control already exists when the constructor sets its permissions.
  ''' </summary>
  Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Holds the configuration passed to the constructor. That same object is also handed to
    ''' Tabs.UseCustomKeyHandlers at the end of construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
#Region "Framework Fields"

    ''' <summary>
    ''' The title label fulfils the IFields title member. It uses font size 14 with both StyleHelper
    ''' flags False, and white text with the fixed caption "Order Details".
    ''' </summary>
    Property HeaderPanelTitleLabel As New Labels.Label With {.Font = Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Order Details"} Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

    ''' <summary>
    ''' The subtitle label has no caption in this class, so it starts empty. It uses font size 12
    ''' with yellow text, which sets it apart from the white title.
    ''' </summary>
    Property HeaderPanelSubTitleLabel As New Labels.Label With {.Font = Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow} Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' The caption is built once, when the Fields object is constructed. A display name X and role
    ''' Y give "X - Y", and later changes to the current user do not update it. AutoSize is False
    ''' and the alignment is TopRight, so the text sits in the top-right of whatever size the layout
    ''' assigns. Unlike the title and subtitle labels, it has no Implements clause.
    ''' </summary>
    Property HeaderPanelUserInfoLabel As New Labels.Label With {.Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole, .AutoSize = False, .Font = Helpers.StyleHelper.GetFont(8.25, False, False), .ForeColor = Color.White, .TextAlignment = ContentAlignment.TopRight}

    ''' <summary>
    ''' This nullable screen identifier defaults to 998 and stays writable after construction.
    ''' </summary>
    Property AppScreenID As Integer? = 998

    ''' <summary>
    ''' Stays Nothing until the last steps of the constructor, so nothing may read it before
    ''' construction has finished.
    ''' </summary>
    Property Tabs As CloudStreet.WinForms.Layout.Tabs.TabStrip

    ''' <summary>
    ''' The tab name "Main" matches the second argument given to the TabStrip at the end of the
    ''' constructor.
    ''' </summary>
    Property MainTab As New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Main", .Caption = "Order Details"}
    ''' <summary>
    ''' The cancel button gets a Name but is not a data action. Unlike the save buttons, it gets no
    ''' security group in the constructor. DefaultTabStop False keeps it out of the default tab
    ''' order.
    ''' </summary>
    Property MainCancelButton As New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
    ''' <summary>
    ''' The save button has no Name, unlike the cancel button beside it. It is marked IsDataAction
    ''' and receives the "Sales" group in the constructor.
    ''' </summary>
    Property MainSaveButton As New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}


    Property MachineTab As New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "Machine", .Caption = "Machine"}
    ''' <summary>
    ''' This cancel button has the same Name, "CancelButton", as the Main tab's cancel button. Code
    ''' that looks a button up by Name alone cannot tell the two apart.
    ''' </summary>
    Property MachineCancelButton As New Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False} 'Cancel btn
    Property MachineSaveButton As New Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

    ''' <summary>
    ''' The tab is named "SalesOrderLine" but captioned "Items". It comes third in the tab strip,
    ''' after Main and Machine.
    ''' </summary>
    Property SalesOrderLineTab As New CloudStreet.WinForms.Layout.Tabs.Tab With {.Name = "SalesOrderLine", .Caption = "Items"}
    ''' <summary>
    ''' The five order-action buttons share height 29, IsDataAction True and the "Sales" group. The
    ''' "&amp;" in a caption sits before the letter that WinForms uses as the access key, so
    ''' "&amp;Add Order" marks A. "Confirm Order" has no marker.
    ''' </summary>
    Property AddSalesOrderButton As New Controls.Buttons.Button With {.Caption = "&Add Order", .Name = "AddSalesOrder", .Height = 29, .IsDataAction = True}
    Property CancelSalesOrderButton As New Controls.Buttons.Button With {.Caption = "Cancel &Order", .Name = "CancelSalesOrder", .Height = 29, .IsDataAction = True}
    Property ConfirmSalesOrderButton As New Controls.Buttons.Button With {.Caption = "Confirm Order", .Name = "ConfirmSalesOrder", .Height = 29, .IsDataAction = True}
    Property IssueRequisitionButton As New Controls.Buttons.Button With {.Caption = "Issue &Requisition", .Name = "IssueRequisition", .Height = 29, .IsDataAction = True}
    Property IssueQuotationButton As New Controls.Buttons.Button With {.Caption = "Issue &Quotation", .Name = "IssueQuotation", .Height = 29, .IsDataAction = True}
    ''' <summary>
    ''' This button is 23 high, to line up with the input rows rather than the 29-high tab buttons.
    ''' It is the only button here that is not a data action. It is also the only control the
    ''' constructor places in the "Suppliers" security group instead of "Sales".
    ''' </summary>
    Property Machine_EditSupplierButton As New Controls.Buttons.Button With {.Caption = "ED&IT", .Name = "EditSupplier", .Height = 23, .IsDataAction = False}

    ''' <summary>
    ''' The button is 23 high, like the edit-supplier button, and is a data action in the "Sales"
    ''' group.
    ''' </summary>
    Property SalesOrderLine_AddSalesOrderLineButton As New Controls.Buttons.Button With {.Caption = "Add Spare Part", .Name = "AddSalesOrderLine", .Height = 23, .IsDataAction = True}


#End Region


#Region "Fields"
    ''' <summary>
    ''' The properties in this block hold values of the loaded order that have no control of their
    ''' own. Each one starts as Nothing, which stands for "not set" and is distinct from zero or an
    ''' empty string.
    ''' </summary>
    Property CancelledByUID As Integer? = Nothing
    Property CancelledDateTime As Date? = Nothing
    Property ClientID As Integer? = Nothing
    Property ConfirmedByUID As Integer? = Nothing
    Property ConfirmedDateTime As Date? = Nothing
    Property EmailAddress As String = Nothing
    ''' <summary>
    ''' The Boolean? flags here have three states: Nothing, True and False. Code that reads them
    ''' must handle Nothing before testing for True or False.
    ''' </summary>
    Property HasSalesOrderLine As Boolean? = Nothing
    Property IsAncillary As Boolean? = Nothing
    Property IsConfirmed As Boolean? = Nothing
    ''' <summary>
    ''' IsNotConfirmed is stored separately from IsConfirmed. Nothing in this class keeps the two
    ''' opposite, so code that sets one has to set the other itself.
    ''' </summary>
    Property IsNotConfirmed As Boolean? = Nothing
    Property IsSparePart As Boolean? = Nothing
    Property LegacyOrderNumber As String = Nothing
    ''' <summary>
    ''' These IDs are the keys behind OrderStatusNameTextBox and OrderTypeNameTextBox, which show
    ''' only the names.
    ''' </summary>
    Property OrderStatusID As Integer? = Nothing
    Property OrderTypeID As Integer? = Nothing
    Property QuotedByUID As Integer? = Nothing
    Property QuotedDate As Date? = Nothing
    Property RequisitionByUID As Integer? = Nothing
    Property RequisitionDate As Date? = Nothing
    Property SalesOrderFullName As String = Nothing
    ''' <summary>
    ''' This is the order's own key. The grid's hidden SalesOrderID column is a separate column
    ''' object that holds the same field for each line.
    ''' </summary>
    Property SalesOrderID As Integer? = Nothing
    Property TrafficLightID As Integer? = Nothing
    ''' <summary>
    ''' This nullable key sits beside the machine combo boxes and SupplierID. No control displays it
    ''' directly.
    ''' </summary>
    Property MachineID As Integer? = Nothing

    ''' <summary>
    ''' Each input has a matching _Label property. The constructor gives each label a security group
    ''' but no design permission type.
    ''' </summary>
    Property ActualDeliveryDateDatePicker_Label As New Labels.Label With {.Caption = "Actual Delivery Date:"}
    ''' <summary>
    ''' The range strings are converted to dates at run time. Day and month are both 01, so each
    ''' converts to 1 January whether the culture reads day first or month first. Every DatePicker
    ''' in this file uses the same 1900 to 2050 range and the "dd/MM/yyyy" format.
    ''' </summary>
    Property ActualDeliveryDateDatePicker As New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker With {
      .Name = "ActualDeliveryDateDatePicker",
      .MinValue = CType("01/01/1900", Date),
      .MaxValue = CType("01/01/2050", Date),
      .FormatString = "dd/MM/yyyy",
      .Height = 23
    }

    Property ActualExchangeReturnDateDatePicker_Label As New Labels.Label With {.Caption = "Actual Return Date:"}
    Property ActualExchangeReturnDateDatePicker As New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker With {
      .Name = "ActualExchangeReturnDateDatePicker",
      .MinValue = CType("01/01/1900", Date),
      .MaxValue = CType("01/01/2050", Date),
      .FormatString = "dd/MM/yyyy",
      .Height = 23
    }

    Property ClientNameTextBox_Label As New Labels.Label With {.Caption = "Client:"}
    ''' <summary>
    ''' The client name is shown as text and is ReadOnly by design permission. The client key is
    ''' held in ClientID.
    ''' </summary>
    Property ClientNameTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "ClientNameTextBox",
      .Height = 23
    }

    ''' <summary>
    ''' The customer order number has a 30-character limit, the same as OrderNoTextBox.
    ''' </summary>
    Property CustomerOrderNoTextBox_Label As New Labels.Label With {.Caption = "Customer Order No:"}
    Property CustomerOrderNoTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "CustomerOrderNoTextBox",
      .MaxLength = 30,
      .Height = 23
    }

    ''' <summary>
    ''' Of the order totals, only the delivery total has an Enabled design permission and a value
    ''' range.
    ''' </summary>
    Property DeliveryTotalTextBox_Label As New Labels.Label With {.Caption = "Delivery:"}
    ''' <summary>
    ''' The range is 0 to 1000000000000, which is 10^12. That value has 13 digits, which matches
    ''' MaxLength 13. The "c2" format shows two decimals with the culture's currency symbol, so
    ''' 1234.5 displays as 1,234.50 with that symbol.
    ''' </summary>
    Property DeliveryTotalTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
      .Name = "DeliveryTotalTextBox",
      .MinValue = 0,
      .MaxValue = 1000000000000D,
      .MaxLength = 13,
      .FormatString = "c2",
      .TextAlignment = HorizontalAlignment.Right,
      .Height = 23
    }

    Property DiscountPercentTextBox_Label As New Labels.Label With {.Caption = "Discount:"}
    ''' <summary>
    ''' The "p2" format multiplies the stored value by 100, so 0.125 displays as 12.50%. This box
    ''' sets no MinValue, MaxValue or MaxLength, unlike MachineDiscountPercentTextBox.
    ''' </summary>
    Property DiscountPercentTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
      .Name = "DiscountPercentTextBox",
      .FormatString = "p2",
      .TextAlignment = HorizontalAlignment.Right,
      .Height = 23
    }

    Property GoodsTotalTextBox_Label As New Labels.Label With {.Caption = "Goods:"}
    ''' <summary>
    ''' Like the order, profit and supplier price totals, this box sets only format, alignment and
    ''' height. It has no range or length limit.
    ''' </summary>
    Property GoodsTotalTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
      .Name = "GoodsTotalTextBox",
      .FormatString = "c2",
      .TextAlignment = HorizontalAlignment.Right,
      .Height = 23
    }

    ''' <summary>
    ''' vbNewLine splits the caption over two lines. The special-instructions label does the same.
    ''' </summary>
    Property InvoicingInstructionsTextBox_Label As New Labels.Label With {.Caption = "Invoicing" & vbNewLine & "Instructions:"}
    ''' <summary>
    ''' The box is multi-line with a 2000-character limit, the same as SpecialInstructionsTextBox.
    ''' Its Height of 23 matches the single-line inputs.
    ''' </summary>
    Property InvoicingInstructionsTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "InvoicingInstructionsTextBox",
      .MaxLength = 2000,
      .IsMultiLine = True,
      .Height = 23
    }

    Property IsServiceExchangeCheckBox_Label As New Labels.Label With {.Caption = "Service Exchange?:"}
    ''' <summary>
    ''' The check box is sized at 23 like the text inputs. It is in the "Sales" group and Enabled.
    ''' </summary>
    Property IsServiceExchangeCheckBox As New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {
      .Name = "IsServiceExchangeCheckBox",
      .Height = 23
    }

    ''' <summary>
    ''' A trailing "*" in a caption marks a control whose IsRequired is True. The six starred labels
    ''' are Order Date, Control System, Machine Range, Supplier, Machine Model and Sale Type. Keep
    ''' the star and IsRequired in step when adding or changing a field.
    ''' </summary>
    Property OrderDateTimeDateTimePicker_Label As New Labels.Label With {.Caption = "Order Date: *"}
    ''' <summary>
    ''' This is the only picker that also shows the time. "HH" is the 24-hour clock, so 2:05 pm
    ''' displays as 14:05. Its range strings include 00:00, and the day-and-month-are-01 reasoning
    ''' still applies to them.
    ''' </summary>
    Property OrderDateTimeDateTimePicker As New CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker With {
      .Name = "OrderDateTimeDateTimePicker",
      .IsRequired = True,
      .MinValue = CType("01/01/1900 00:00", Date),
      .MaxValue = CType("01/01/2050 00:00", Date),
      .FormatString = "dd/MM/yyyy HH:mm",
      .Height = 23
    }

    Property OrderNoTextBox_Label As New Labels.Label With {.Caption = "Order No:"}
    ''' <summary>
    ''' The order number allows 30 characters and its design permission is Enabled.
    ''' </summary>
    Property OrderNoTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "OrderNoTextBox",
      .MaxLength = 30,
      .Height = 23
    }

    Property OrderStatusNameTextBox_Label As New Labels.Label With {.Caption = "Order Status:"}
    ''' <summary>
    ''' The box shows the status name only. The key is held in OrderStatusID.
    ''' </summary>
    Property OrderStatusNameTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "OrderStatusNameTextBox",
      .Height = 23
    }

    Property OrderTotalTextBox_Label As New Labels.Label With {.Caption = "Total:"}
    ''' <summary>
    ''' The order total is right-aligned and uses the "c2" format, like the other totals.
    ''' </summary>
    Property OrderTotalTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
      .Name = "OrderTotalTextBox",
      .FormatString = "c2",
      .TextAlignment = HorizontalAlignment.Right,
      .Height = 23
    }

    Property OrderTypeNameTextBox_Label As New Labels.Label With {.Caption = "Order Type:"}
    ''' <summary>
    ''' The box shows the order type name only. The key is held in OrderTypeID.
    ''' </summary>
    Property OrderTypeNameTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "OrderTypeNameTextBox",
      .Height = 23
    }

    Property ProfitTotalTextBox_Label As New Labels.Label With {.Caption = "Profit:"}
    ''' <summary>
    ''' The profit total has the same display settings as the goods and order totals.
    ''' </summary>
    Property ProfitTotalTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
      .Name = "ProfitTotalTextBox",
      .FormatString = "c2",
      .TextAlignment = HorizontalAlignment.Right,
      .Height = 23
    }

    Property ScheduledDeliveryDateDatePicker_Label As New Labels.Label With {.Caption = "Est. Delivery Date:"}
    ''' <summary>
    ''' The estimated delivery date uses the shared picker range and format. It pairs with
    ''' ActualDeliveryDateDatePicker.
    ''' </summary>
    Property ScheduledDeliveryDateDatePicker As New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker With {
      .Name = "ScheduledDeliveryDateDatePicker",
      .MinValue = CType("01/01/1900", Date),
      .MaxValue = CType("01/01/2050", Date),
      .FormatString = "dd/MM/yyyy",
      .Height = 23
    }

    Property ScheduledExchangeReturnDateDatePicker_Label As New Labels.Label With {.Caption = "Sch. Return Date:"}
    ''' <summary>
    ''' The scheduled return date pairs with ActualExchangeReturnDateDatePicker. Both date pickers
    ''' are Enabled.
    ''' </summary>
    Property ScheduledExchangeReturnDateDatePicker As New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker With {
      .Name = "ScheduledExchangeReturnDateDatePicker",
      .MinValue = CType("01/01/1900", Date),
      .MaxValue = CType("01/01/2050", Date),
      .FormatString = "dd/MM/yyyy",
      .Height = 23
    }

    Property SpecialInstructionsTextBox_Label As New Labels.Label With {.Caption = "Special" & vbNewLine & "Instructions:"}
    ''' <summary>
    ''' These settings match InvoicingInstructionsTextBox: multi-line, 2000 characters, 23 high.
    ''' </summary>
    Property SpecialInstructionsTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "SpecialInstructionsTextBox",
      .MaxLength = 2000,
      .IsMultiLine = True,
      .Height = 23
    }

    Property SupplierPriceTotalTextBox_Label As New Labels.Label With {.Caption = "Supplier Price:"}
    ''' <summary>
    ''' This is the order-level supplier total. MachineSupplierPriceTextBox is a separate, editable
    ''' price for the machine.
    ''' </summary>
    Property SupplierPriceTotalTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
      .Name = "SupplierPriceTotalTextBox",
      .FormatString = "c2",
      .TextAlignment = HorizontalAlignment.Right,
      .Height = 23
    }

    Property RequestedByContactIDComboBox_Label As New Labels.Label With {.Caption = "Client Contact:"}
    ''' <summary>
    ''' This combo box and the next two are neither required nor starred, and all three are Enabled.
    ''' The code in this class gives them no items.
    ''' </summary>
    Property RequestedByContactIDComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "RequestedByContactIDComboBox",
      .Height = 23
    }

    Property DefaultEngineerUIDComboBox_Label As New Labels.Label With {.Caption = "Default Engineer:"}
    ''' <summary>
    ''' The default engineer combo box has the same settings as the contact combo box.
    ''' </summary>
    Property DefaultEngineerUIDComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "DefaultEngineerUIDComboBox",
      .Height = 23
    }

    Property DeliveryOptionIDComboBox_Label As New Labels.Label With {.Caption = "Delivery Option:"}
    ''' <summary>
    ''' The delivery option combo box has the same settings as the other two optional combo boxes.
    ''' </summary>
    Property DeliveryOptionIDComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "DeliveryOptionIDComboBox",
      .Height = 23
    }

    Property InstallationDateTextBox_Label As New Labels.Label With {.Caption = "Installation Date:"}
    ''' <summary>
    ''' This is the only date shown in a masked text box rather than a picker. Because its type is
    ''' Date?, it can hold no date at all. "dd MMM yyyy" shows the month as a short name, so day 5
    ''' of March displays as "05 Mar" followed by the year, spelled according to the culture.
    ''' </summary>
    Property InstallationDateTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedDateTimeTextBox(Of Date?) With {
      .Name = "InstallationDateTextBox",
      .FormatString = "dd MMM yyyy",
      .Height = 23
    }

    Property InstallationPackTextBox_Label As New Labels.Label With {.Caption = "Installation Pack:"}
    ''' <summary>
    ''' The installation pack text allows 200 characters and is Enabled.
    ''' </summary>
    Property InstallationPackTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "InstallationPackTextBox",
      .MaxLength = 200,
      .Height = 23
    }

    Property InstallationPackSentDateDatePicker_Label As New Labels.Label With {.Caption = "Sent Date:"}
    ''' <summary>
    ''' The sent date uses the shared picker range and format. It is Enabled.
    ''' </summary>
    Property InstallationPackSentDateDatePicker As New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker With {
      .Name = "InstallationPackSentDateDatePicker",
      .MinValue = CType("01/01/1900", Date),
      .MaxValue = CType("01/01/2050", Date),
      .FormatString = "dd/MM/yyyy",
      .Height = 23
    }

    Property MachineControlSystemIDComboBox_Label As New Labels.Label With {.Caption = "Control System: *"}
    ''' <summary>
    ''' The four machine combo boxes are required and Enabled by design.
    ''' </summary>
    Property MachineControlSystemIDComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "MachineControlSystemIDComboBox",
      .IsRequired = True,
      .Height = 23
    }

    Property MachineCustomerPriceTextBox_Label As New Labels.Label With {.Caption = "Customer Price:"}
    ''' <summary>
    ''' The range and MaxLength match DeliveryTotalTextBox: 0 to 10^12, which is 13 digits. It sets
    ''' no TextAlignment, unlike the right-aligned order totals.
    ''' </summary>
    Property MachineCustomerPriceTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
      .Name = "MachineCustomerPriceTextBox",
      .MinValue = 0,
      .MaxValue = 1000000000000D,
      .MaxLength = 13,
      .FormatString = "c2",
      .Height = 23
    }

    Property MachineDiscountPercentTextBox_Label As New Labels.Label With {.Caption = "Discount:"}
    ''' <summary>
    ''' Like DiscountPercentTextBox, this box uses the "p2" format, which displays 0.05 as 5.00%.
    ''' Unlike that box, it sets a MinValue of 0 and is Enabled rather than ReadOnly.
    ''' </summary>
    Property MachineDiscountPercentTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
      .Name = "MachineDiscountPercentTextBox",
      .MinValue = 0,
      .MaxValue = 100000000000D,
      .MaxLength = 28,
      .FormatString = "p2",
      .Height = 23
    }

    Property MachineRangeIDComboBox_Label As New Labels.Label With {.Caption = "Machine Range: *"}
    Property MachineRangeIDComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "MachineRangeIDComboBox",
      .IsRequired = True,
      .Height = 23
    }

    Property MachineSupplierPriceTextBox_Label As New Labels.Label With {.Caption = "Supplier Price:"}
    ''' <summary>
    ''' These settings match MachineCustomerPriceTextBox: 0 to 10^12, 13 characters, "c2",
    ''' left-aligned.
    ''' </summary>
    Property MachineSupplierPriceTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {
      .Name = "MachineSupplierPriceTextBox",
      .MinValue = 0,
      .MaxValue = 1000000000000D,
      .MaxLength = 13,
      .FormatString = "c2",
      .Height = 23
    }

    Property MazakPOTextBox_Label As New Labels.Label With {.Caption = "MAZAK PO No:"}
    ''' <summary>
    ''' The purchase order number allows 50 characters, the same limit as SerialNoTextBox.
    ''' </summary>
    Property MazakPOTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "MazakPOTextBox",
      .MaxLength = 50,
      .Height = 23
    }

    Property SerialNoTextBox_Label As New Labels.Label With {.Caption = "Serial No:"}
    ''' <summary>
    ''' The serial number allows 50 characters and is Enabled.
    ''' </summary>
    Property SerialNoTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "SerialNoTextBox",
      .MaxLength = 50,
      .Height = 23
    }

    Property SpecificationDetailsTextBox_Label As New Labels.Label With {.Caption = "Specification Details:"}
    ''' <summary>
    ''' The 250000-character limit is by far the largest in this file. The box is multi-line at the
    ''' standard height of 23.
    ''' </summary>
    Property SpecificationDetailsTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
      .Name = "SpecificationDetailsTextBox",
      .MaxLength = 250000,
      .IsMultiLine = True,
      .Height = 23
    }

    ''' <summary>
    ''' The supplier is chosen through the "&gt;&gt;" button, next to a text box that is ReadOnly by
    ''' design permission. The text box has no Height set, unlike the other inputs. SupplierID is a
    ''' separate nullable key, beside the text the box shows.
    ''' </summary>
    Property SupplierIDSelector_Button As New Controls.Buttons.Button With {.Caption = ">>", .IsDataAction = True}
    ''' <summary>
    ''' The star matches IsRequired on SupplierIDSelector.
    ''' </summary>
    Property SupplierIDSelector_Label As New Labels.Label With {.Caption = "Supplier: *"}
    ''' <summary>
    ''' IsRequired applies to this text box, not to the SupplierID value. The constructor gives the
    ''' box a ReadOnly design permission but gives the "&gt;&gt;" button a security group only.
    ''' </summary>
    Property SupplierIDSelector As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {
      .IsRequired = True,
      .Name = "SupplierIDSelector"
    }
    ''' <summary>
    ''' Without an initializer an Integer? property still starts as Nothing, the same as the
    ''' explicit "= Nothing" on the other keys.
    ''' </summary>
    Property SupplierID As Integer?


    Property WarrantyEndDateDatePicker_Label As New Labels.Label With {.Caption = "End Date:"}
    ''' <summary>
    ''' The warranty end date uses the shared picker range and format.
    ''' </summary>
    Property WarrantyEndDateDatePicker As New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker With {
      .Name = "WarrantyEndDateDatePicker",
      .MinValue = CType("01/01/1900", Date),
      .MaxValue = CType("01/01/2050", Date),
      .FormatString = "dd/MM/yyyy",
      .Height = 23
    }

    Property WarrantyPeriodTextBox_Label As New Labels.Label With {.Caption = "Warranty Months:"}
    ''' <summary>
    ''' This is an integer box. "n0" shows no decimals and adds group separators, so 24 displays as
    ''' 24 and 1200 as 1,200.
    ''' </summary>
    Property WarrantyPeriodTextBox As New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
      .Name = "WarrantyPeriodTextBox",
      .MinValue = 0,
      .MaxValue = 2000000000,
      .MaxLength = 9,
      .FormatString = "n0",
      .Height = 23
    }

    Property WarrantyStartDateDatePicker_Label As New Labels.Label With {.Caption = "Start Date:"}
    ''' <summary>
    ''' The warranty start date uses the shared picker range and format. It is Enabled like the end
    ''' date.
    ''' </summary>
    Property WarrantyStartDateDatePicker As New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker With {
      .Name = "WarrantyStartDateDatePicker",
      .MinValue = CType("01/01/1900", Date),
      .MaxValue = CType("01/01/2050", Date),
      .FormatString = "dd/MM/yyyy",
      .Height = 23
    }

    Property MachineModelIDComboBox_Label As New Labels.Label With {.Caption = "Machine Model: *"}
    Property MachineModelIDComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "MachineModelIDComboBox",
      .IsRequired = True,
      .Height = 23
    }

    Property SaleTypeIDComboBox_Label As New Labels.Label With {.Caption = "Sale Type: *"}
    ''' <summary>
    ''' Sale type is one of the four required machine combo boxes, together with control system,
    ''' range and model.
    ''' </summary>
    Property SaleTypeIDComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
      .Name = "SaleTypeIDComboBox",
      .IsRequired = True,
      .Height = 23
    }

    ''' <summary>
    ''' Stays Nothing until the constructor has assigned every column, and only then is the grid
    ''' created.
    ''' </summary>
    Property SalesOrderLineGrid As CloudStreet.WinForms.Controls.Grids.Grid
    ''' <summary>
    ''' The structure is never instantiated. It exists to carry the column definitions as shared
    ''' properties. Because they are Shared, every new Fields object overwrites the same column
    ''' objects for all instances in the process.
    ''' </summary>
    Friend Structure SalesOrderLineGrid_Columns
      '  Static properties are the columns in the grid 

      Public Shared Property COLUMN_ISVALID As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_HASCHANGED As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ISDELETED As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORFLAG As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORBUTTON As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property COLUMN_ERRORTEXT As CloudStreet.WinForms.Controls.Grids.GridColumn

      ''' <summary>
      ''' These properties are the line data columns. The constructor assigns them after the six
      ''' bookkeeping columns.
      ''' </summary>
      Public Shared Property SalesOrderID As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property SalesOrderLineID As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property MachineFullName As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property PartNameAndCode As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property SupplierName As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property Quantity As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property CustomerUnitPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property CustomerLinePrice As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property SupplierUnitPrice As CloudStreet.WinForms.Controls.Grids.GridColumn
      Public Shared Property SupplierLinePrice As CloudStreet.WinForms.Controls.Grids.GridColumn

      Public Shared Property DeliveryOptionName As CloudStreet.WinForms.Controls.Grids.GridColumn

      Public Shared Property EditSalesOrderLineButton As CloudStreet.WinForms.Controls.Grids.GridColumn
    End Structure

    ''' <summary>
    ''' The constructor relies on a fixed order: control permissions first, then the grid columns,
    ''' then the Grid, which is given the structure's type, then the tab strip, and finally the key
    ''' handlers on that strip. Moving a later step above an earlier one would hand the grid or the
    ''' strip unset members.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      _cfg = configuration

      ' The tabs, the save buttons and the order-action buttons share the "Sales" group. Neither
      ' cancel button, nor any header label, gets a group here.
      MainTab.ControlPermissions.SecurityGroup = "Sales"
      MainSaveButton.ControlPermissions.SecurityGroup = "Sales"
      MachineTab.ControlPermissions.SecurityGroup = "Sales"
      MachineSaveButton.ControlPermissions.SecurityGroup = "Sales"
      SalesOrderLineTab.ControlPermissions.SecurityGroup = "Sales"
      AddSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"
      CancelSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"
      ConfirmSalesOrderButton.ControlPermissions.SecurityGroup = "Sales"
      IssueRequisitionButton.ControlPermissions.SecurityGroup = "Sales"
      IssueQuotationButton.ControlPermissions.SecurityGroup = "Sales"
      ' This button alone is placed in the "Suppliers" group.
      Machine_EditSupplierButton.ControlPermissions.SecurityGroup = "Suppliers"
      SalesOrderLine_AddSalesOrderLineButton.ControlPermissions.SecurityGroup = "Sales"

      ' Each input follows the same pattern: a security group and a design permission type for the
      ' control, and a security group alone for its label.
      ActualDeliveryDateDatePicker.ControlPermissions.SecurityGroup = "Sales"
      ActualDeliveryDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      ActualDeliveryDateDatePicker_Label.ControlPermissions.SecurityGroup = "Sales"
      ActualExchangeReturnDateDatePicker.ControlPermissions.SecurityGroup = "Sales"
      ActualExchangeReturnDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      ActualExchangeReturnDateDatePicker_Label.ControlPermissions.SecurityGroup = "Sales"
      ClientNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      ' Two design permissions are in use. ReadOnly goes to the client name, order status and
      ' order type names, the goods, discount, profit, supplier price and order totals, the
      ' installation date and the supplier selector. Enabled goes to the remaining inputs. Keep a
      ' new field consistent with the fields of its kind.
      ClientNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      CustomerOrderNoTextBox.ControlPermissions.SecurityGroup = "Sales"
      CustomerOrderNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      CustomerOrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      DeliveryTotalTextBox.ControlPermissions.SecurityGroup = "Sales"
      DeliveryTotalTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      DeliveryTotalTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      DiscountPercentTextBox.ControlPermissions.SecurityGroup = "Sales"
      DiscountPercentTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      DiscountPercentTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      GoodsTotalTextBox.ControlPermissions.SecurityGroup = "Sales"
      GoodsTotalTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      GoodsTotalTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      InvoicingInstructionsTextBox.ControlPermissions.SecurityGroup = "Sales"
      InvoicingInstructionsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      InvoicingInstructionsTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      IsServiceExchangeCheckBox.ControlPermissions.SecurityGroup = "Sales"
      IsServiceExchangeCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      IsServiceExchangeCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"
      OrderDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Sales"
      OrderDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      OrderDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Sales"
      OrderNoTextBox.ControlPermissions.SecurityGroup = "Sales"
      OrderNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      OrderNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      OrderStatusNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      OrderStatusNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      OrderStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      OrderTotalTextBox.ControlPermissions.SecurityGroup = "Sales"
      OrderTotalTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      OrderTotalTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      OrderTypeNameTextBox.ControlPermissions.SecurityGroup = "Sales"
      OrderTypeNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      OrderTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ProfitTotalTextBox.ControlPermissions.SecurityGroup = "Sales"
      ProfitTotalTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      ProfitTotalTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ScheduledDeliveryDateDatePicker.ControlPermissions.SecurityGroup = "Sales"
      ScheduledDeliveryDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      ScheduledDeliveryDateDatePicker_Label.ControlPermissions.SecurityGroup = "Sales"
      ScheduledExchangeReturnDateDatePicker.ControlPermissions.SecurityGroup = "Sales"
      ScheduledExchangeReturnDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      ScheduledExchangeReturnDateDatePicker_Label.ControlPermissions.SecurityGroup = "Sales"
      SpecialInstructionsTextBox.ControlPermissions.SecurityGroup = "Sales"
      SpecialInstructionsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      SpecialInstructionsTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      SupplierPriceTotalTextBox.ControlPermissions.SecurityGroup = "Sales"
      SupplierPriceTotalTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      SupplierPriceTotalTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      RequestedByContactIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      RequestedByContactIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      RequestedByContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      DefaultEngineerUIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      DefaultEngineerUIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      DefaultEngineerUIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      DeliveryOptionIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      DeliveryOptionIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      DeliveryOptionIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      InstallationDateTextBox.ControlPermissions.SecurityGroup = "Sales"
      InstallationDateTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      InstallationDateTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      InstallationPackTextBox.ControlPermissions.SecurityGroup = "Sales"
      InstallationPackTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      InstallationPackTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      InstallationPackSentDateDatePicker.ControlPermissions.SecurityGroup = "Sales"
      InstallationPackSentDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      InstallationPackSentDateDatePicker_Label.ControlPermissions.SecurityGroup = "Sales"
      MachineControlSystemIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      MachineControlSystemIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      MachineControlSystemIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      MachineCustomerPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
      MachineCustomerPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      MachineCustomerPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      MachineDiscountPercentTextBox.ControlPermissions.SecurityGroup = "Sales"
      MachineDiscountPercentTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      MachineDiscountPercentTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      MachineRangeIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      MachineRangeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      MachineRangeIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      MachineSupplierPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
      MachineSupplierPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      MachineSupplierPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      MazakPOTextBox.ControlPermissions.SecurityGroup = "Sales"
      MazakPOTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      MazakPOTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      SerialNoTextBox.ControlPermissions.SecurityGroup = "Sales"
      SerialNoTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      SerialNoTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      SpecificationDetailsTextBox.ControlPermissions.SecurityGroup = "Sales"
      SpecificationDetailsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      SpecificationDetailsTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      ' Like the labels, the ">>" button gets a security group but no design permission type.
      SupplierIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"
      SupplierIDSelector.ControlPermissions.SecurityGroup = "Sales"
      SupplierIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
      SupplierIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"
      WarrantyEndDateDatePicker.ControlPermissions.SecurityGroup = "Sales"
      WarrantyEndDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      WarrantyEndDateDatePicker_Label.ControlPermissions.SecurityGroup = "Sales"
      WarrantyPeriodTextBox.ControlPermissions.SecurityGroup = "Sales"
      WarrantyPeriodTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      WarrantyPeriodTextBox_Label.ControlPermissions.SecurityGroup = "Sales"
      WarrantyStartDateDatePicker.ControlPermissions.SecurityGroup = "Sales"
      WarrantyStartDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      WarrantyStartDateDatePicker_Label.ControlPermissions.SecurityGroup = "Sales"
      MachineModelIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      MachineModelIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      MachineModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
      SaleTypeIDComboBox.ControlPermissions.SecurityGroup = "Sales"
      SaleTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
      SaleTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

      ' The six COLUMN_* bookkeeping columns are always Hidden String columns with no caption
      ' or security group. They sit in the structure next to the data columns and go through the
      ' same type, so keep their names unchanged.
      SalesOrderLineGrid_Columns.COLUMN_ISVALID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        "COLUMN_ISVALID", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False,
        Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      SalesOrderLineGrid_Columns.COLUMN_HASCHANGED = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        "COLUMN_HASCHANGED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False,
        Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      SalesOrderLineGrid_Columns.COLUMN_ISDELETED = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        "COLUMN_ISDELETED", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False,
        Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      SalesOrderLineGrid_Columns.COLUMN_ERRORFLAG = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        "COLUMN_ERRORFLAG", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False,
        Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The error button column is the only bookkeeping column with a width (21) and a pin (left).
      ' It is still Hidden.
      SalesOrderLineGrid_Columns.COLUMN_ERRORBUTTON = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        "COLUMN_ERRORBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, 21,
        Telerik.WinControls.UI.PinnedColumnPosition.Left, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False,
        Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      SalesOrderLineGrid_Columns.COLUMN_ERRORTEXT = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        "COLUMN_ERRORTEXT", CloudStreet.WinForms.Controls.Grids.ColumnType.Text, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False,
        Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The data column names come from SalesOrderLine_GridList.Fields, so they follow that list's
      ' field names. A renamed field reaches the grid without edits here. Both ID columns are
      ' Decimal and Hidden.
      SalesOrderLineGrid_Columns.SalesOrderID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SalesOrderID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False,
        Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The same SalesOrderLineID field name is passed again as the third argument when the Grid
      ' is created.
      SalesOrderLineGrid_Columns.SalesOrderLineID = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SalesOrderLineID, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, Nothing, Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.Hidden, False, False, False, False,
        Nothing, Nothing, Nothing, Nothing, CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The visible data columns are ReadOnly and carry the "Sales" group. Here 254 is the value
      ' given in that argument position, and the same position holds 153 and 100 for the next
      ' columns.
      SalesOrderLineGrid_Columns.MachineFullName = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.MachineFullName, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Machine", Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
        254, Nothing, Nothing, "Sales", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The part column is text and ReadOnly, captioned "Part", with 153 in the same position as
      ' the machine column's 254.
      SalesOrderLineGrid_Columns.PartNameAndCode = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.PartNameAndCode, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Part", Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
        153, Nothing, Nothing, "Sales", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' The supplier name column uses 100 in that position, the same as the delivery option
      ' column.
      SalesOrderLineGrid_Columns.SupplierName = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SupplierName, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Supplier", Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
        100, Nothing, Nothing, "Sales", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
      ' Quantity is stored as Decimal but formatted "n0", so it shows no decimals. It has a Sum
      ' summary, so two lines with 2 and 3 show a total of 5. It is 60 wide and right-aligned.
      SalesOrderLineGrid_Columns.Quantity = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.Quantity, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Qty", 60,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
        Nothing, Nothing, Nothing, "Sales", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "n0", False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "n0", "n0", Nothing)
      ' vbCrLf splits the header over two lines. The unit price columns carry no summary, while
      ' the line price columns sum. A per-unit figure added across lines would not be a price.
      SalesOrderLineGrid_Columns.CustomerUnitPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.CustomerUnitPrice, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Customer" + vbCrLf + "Unit Price", 90,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
        Nothing, Nothing, Nothing, "Sales", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      ' The Sum summary uses "c2". For example, line prices of 30.00 and 45.00 give a summary of
      ' 75.00. Quantity and the two line price columns are the only summed columns.
      SalesOrderLineGrid_Columns.CustomerLinePrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.CustomerLinePrice, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Customer" + vbCrLf + "Line Price", 90,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
        Nothing, Nothing, Nothing, "Sales", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "c2", False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      SalesOrderLineGrid_Columns.SupplierUnitPrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SupplierUnitPrice, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Supplier" + vbCrLf + "Unit Price", 90,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
        Nothing, Nothing, Nothing, "Sales", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)
      ' The supplier line price matches the customer line price: 90 wide, summed, "c2".
      SalesOrderLineGrid_Columns.SupplierLinePrice = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.SupplierLinePrice, CloudStreet.WinForms.Controls.Grids.ColumnType.Decimal, "Supplier" + vbCrLf + "Line Price", 90,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
        Nothing, Nothing, Nothing, "Sales", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.Sum, "c2", False, Nothing,
        ContentAlignment.MiddleRight, Nothing, Nothing, Nothing, "c2", "c2", Nothing)

      ' This is the last data column. It is text and ReadOnly, with 100 in the same position as
      ' the supplier name column.
      SalesOrderLineGrid_Columns.DeliveryOptionName = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        MIRELIA.Common.DAL.Silos.SalesOrderLine_GridList.Fields.DeliveryOptionName, CloudStreet.WinForms.Controls.Grids.ColumnType.Text, "Delivery Option", Nothing,
        Telerik.WinControls.UI.PinnedColumnPosition.None, CloudStreet.WinForms.Security.PermissionType.ReadOnly, False, False, False, False,
        100, Nothing, Nothing, "Sales", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' This button column takes a literal name, not a SalesOrderLine_GridList field, so no data
      ' field backs it. It is pinned right at width 29, the same as the 29-high tab buttons.
      ' Unlike the data columns, it is Enabled rather than ReadOnly.
      SalesOrderLineGrid_Columns.EditSalesOrderLineButton = New CloudStreet.WinForms.Controls.Grids.GridColumn(
        "SALESORDERLINEGRID_EDITSALESORDERLINEBUTTON", CloudStreet.WinForms.Controls.Grids.ColumnType.Button, ">>", 29,
        Telerik.WinControls.UI.PinnedColumnPosition.Right, CloudStreet.WinForms.Security.PermissionType.Enabled, True, False, False, False,
        Nothing, Nothing, Nothing, "Sales", CloudStreet.WinForms.Controls.Grids.ColumnSummaryType.None, Nothing, False, Nothing,
        ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

      ' The grid is created after all the shared columns have values, and it is given the
      ' structure's type. The line-ID field name is passed as the third argument, the same name
      ' the hidden SalesOrderLineID column uses. The grid's own design permission is Enabled and
      ' its group is "Sales".
      SalesOrderLineGrid = New CloudStreet.WinForms.Controls.Grids.Grid("SalesOrderLineGrid", GetType(SalesOrderLineGrid_Columns), Common.DAL.Silos.SalesOrderLine_GridList.Fields.SalesOrderLineID,
        CloudStreet.WinForms.Security.PermissionType.Enabled,
        False,
        False,
        False,
        False,
        False,
        False, "Sales", False, Nothing, Nothing, Nothing, False, False)

      ' The list sets the tab order as Main, Machine, then Items. The "Main" argument matches
      ' MainTab's Name.
      Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of CloudStreet.WinForms.Layout.Tabs.Tab) From {MainTab, MachineTab, SalesOrderLineTab}, "Main")

      ' This call must come after Tabs is assigned on the line above. Before that, Tabs is Nothing
      ' and the call would throw. It is given the constructor parameter, which is the same object
      ' stored in _cfg.
      Tabs.UseCustomKeyHandlers(configuration)

    End Sub

#End Region

  End Class



End Namespace
