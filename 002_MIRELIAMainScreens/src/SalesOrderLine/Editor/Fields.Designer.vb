Namespace SalesOrderLine.Editor
Public Class Fields
  Implements CloudStreet.WinForms.Interfaces.IFields

#Region " Configuration "
  Private ReadOnly _cfg As Configuration
#End Region

#Region " Constructor "

  Public Sub New(configuration As Configuration)
    _cfg = configuration

    HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), _
                                                                                    .ForeColor = System.Drawing.Color.White, .Caption = "Sales Order Line"}
    HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), _
                                                                                       .ForeColor = System.Drawing.Color.Yellow}

    MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

    MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
    MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

    MainDeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
    MainDeleteButton.ControlPermissions.SecurityGroup = "Sales"

    Main_EditPartButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "&All Parts >>", .Name = "EditPart", .Height = 23, .IsDataAction = True}
    Main_EditPartButton.ControlPermissions.SecurityGroup = "Sales"

    CustomerLinePriceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "CustomerLinePriceTextBox", .FormatString = "c2", .Height = 23}
    CustomerLinePriceTextBox.ControlPermissions.SecurityGroup = "Sales"
    CustomerLinePriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    CustomerLinePriceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Customer Line Price:"}
    CustomerLinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

    CustomerUnitPriceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "CustomerUnitPriceTextBox", .MinValue = 0, .MaxValue = 1000000000000D, .MaxLength = 13, .FormatString = "c2", .Height = 23}
    CustomerUnitPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
    CustomerUnitPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
    CustomerUnitPriceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Customer Unit Price:"}
    CustomerUnitPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

    DeliveryOptionIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "DeliveryOptionIDComboBox", .Height = 23}
    DeliveryOptionIDComboBox.ControlPermissions.SecurityGroup = "Sales"
    DeliveryOptionIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
    DeliveryOptionIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Delivery Option:"}
    DeliveryOptionIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

    QuantityTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "QuantityTextBox", .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
    QuantityTextBox.ControlPermissions.SecurityGroup = "Sales"
    QuantityTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
    QuantityTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Quantity:"}
    QuantityTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

    SupplierIDSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .IsDataAction = True}
    SupplierIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"
    SupplierIDSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.IsRequired = True, .Name = "SupplierIDSelector"}
    SupplierIDSelector.ControlPermissions.SecurityGroup = "Sales"
    SupplierIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    SupplierIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Supplier: *"}
    SupplierIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"

    SupplierLinePriceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "SupplierLinePriceTextBox", .FormatString = "c2", .Height = 23}
    SupplierLinePriceTextBox.ControlPermissions.SecurityGroup = "Sales"
    SupplierLinePriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    SupplierLinePriceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Supplier Line Price:"}
    SupplierLinePriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

    SupplierUnitPriceTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "SupplierUnitPriceTextBox", .MinValue = 0, .MaxValue = 1000000000000D, .MaxLength = 13, .FormatString = "c2", .Height = 23}
    SupplierUnitPriceTextBox.ControlPermissions.SecurityGroup = "Sales"
    SupplierUnitPriceTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
    SupplierUnitPriceTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Supplier Unit Price:"}
    SupplierUnitPriceTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

    MachineIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "MachineIDComboBox", .IsRequired = True, .Height = 23}
    MachineIDComboBox.ControlPermissions.SecurityGroup = "Sales"
    MachineIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
    MachineIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Machine: *"}
    MachineIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

    PartIDSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>", .IsDataAction = True}
    PartIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"
    PartIDSelector = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.IsRequired = True, .Name = "PartIDSelector"}
    PartIDSelector.ControlPermissions.SecurityGroup = "Sales"
    PartIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
    PartIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Part: *"}
    PartIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"
  End Sub

#End Region

#Region " HeaderPanel "

  Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label
#End Region

#Region " AppScreenID "

  Public Property AppScreenID As Integer? = 1045

#End Region

#Region " MainPanel Buttons "

  Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
  Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

  Public Property MainDeleteButton As CloudStreet.WinForms.Controls.Buttons.Button

  Public Property Main_EditPartButton As CloudStreet.WinForms.Controls.Buttons.Button

#End Region

#Region " Fields "

  Public Property IsConfirmedOrder As Boolean? = Nothing
  Public Property SalesOrderID As Integer? = Nothing
  Public Property SalesOrderLineID As Integer? = Nothing
  Public Property ClientID As Integer? = Nothing
  Public Property OrderTypeID As Integer? = Nothing
  Public Property HasSalesOrderLine As Boolean? = Nothing
  Public Property MachineModelID As Integer? = Nothing

#Region " CustomerLinePriceTextBox_LayoutPanel "

  Public Property CustomerLinePriceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property CustomerLinePriceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
#End Region

#Region " CustomerUnitPriceTextBox_LayoutPanel "

  Public Property CustomerUnitPriceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property CustomerUnitPriceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
#End Region

#Region " DeliveryOptionIDComboBox_LayoutPanel "

  Public Property DeliveryOptionIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property DeliveryOptionIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
#End Region

#Region " QuantityTextBox_LayoutPanel "

  Public Property QuantityTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property QuantityTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
#End Region

#Region " SupplierIDSelector_LayoutPanel "
  Public Property SupplierIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property SupplierIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property SupplierIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
  Public Property SupplierID As Integer?
#End Region

#Region " SupplierLinePriceTextBox_LayoutPanel "

  Public Property SupplierLinePriceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property SupplierLinePriceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
#End Region

#Region " SupplierUnitPriceTextBox_LayoutPanel "

  Public Property SupplierUnitPriceTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property SupplierUnitPriceTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
#End Region

#Region " MachineIDComboBox_LayoutPanel "

  Public Property MachineIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property MachineIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
#End Region

#Region " PartIDSelector_LayoutPanel "
  Public Property PartIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label
  Public Property PartIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property PartIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button
  Public Property PartID As Integer?
#End Region

#End Region

End Class
End Namespace
