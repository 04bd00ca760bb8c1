Imports RalnoRo
Imports RalnoRo.WinForms.Controls

Namespace SalesOrder.Editor
''' <summary>
''' Holds the sales order editor's controls and the nullable entity values exposed through IFields.
''' The constructor builds every header, button and field control except the user info label.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Constructor"

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Save, the "&gt;&gt;" selector, the client box, the order type box and both labels all use
    ''' the "Sales" security group. That group's permissions therefore govern the whole editor, not
    ''' only saving.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {
            .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Add Order"
        }

        HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {
            .Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' DefaultTabStop False keeps Close and Save out of the default tab order. The "&" makes
        ' Alt+C and Alt+S their access keys.
        MainCancelButton = New WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' Save and the ">>" selector are flagged as data actions; Close is not.
        MainSaveButton = New WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

        ClientIDSelector_Button = New WinForms.Controls.Buttons.Button With {.Caption = ">>", .IsDataAction = True}
        ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"

        ' The client box is required and hidden by design permission, while the order type box is
        ' required but only read-only. The "*" in each label caption mirrors IsRequired, so change
        ' them together.
        ClientIDSelector = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.IsRequired = True, .Name = "ClientIDSelector"}
        ClientIDSelector.ControlPermissions.SecurityGroup = "Sales"
        ClientIDSelector.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Hidden
        ClientIDSelector_Label = New WinForms.Controls.Labels.Label With {.Caption = "Client: *"}
        ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"
        OrderTypeIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "OrderTypeIDComboBox", .IsRequired = True, .Height = 23}
        OrderTypeIDComboBox.ControlPermissions.SecurityGroup = "Sales"
        OrderTypeIDComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
        OrderTypeIDComboBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Order Type: *"}
        OrderTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
    End Sub

#End Region

#Region " Header "

    Public Property HeaderPanelTitleLabel As Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 1019 Implements WinForms.Interfaces.IFields.AppScreenID

#End Region

#Region " Save & Cancel Button "

    Public Property MainSaveButton As Buttons.Button Implements WinForms.Interfaces.IFields.MainSaveButton
    Public Property MainCancelButton As Buttons.Button Implements WinForms.Interfaces.IFields.MainCancelButton

#End Region

#Region " Entity Properties "

    ''' <summary>
    ''' Nullable types keep "not set" apart from a real zero, False or empty value. Every entity
    ''' value starts unset.
    ''' </summary>
    Public Property ActualDeliveryDate As Date? = Nothing Implements WinForms.Interfaces.IFields.ActualDeliveryDate
    Public Property ActualExchangeReturnDate As Date? = Nothing Implements WinForms.Interfaces.IFields.ActualExchangeReturnDate
    Public Property CancelledByUID As Integer? = Nothing Implements WinForms.Interfaces.IFields.CancelledByUID
    Public Property CancelledDateTime As Date? = Nothing Implements WinForms.Interfaces.IFields.CancelledDateTime
    Public Property ConfirmedByUID As Integer? = Nothing Implements WinForms.Interfaces.IFields.ConfirmedByUID
    Public Property ConfirmedDateTime As Date? = Nothing Implements WinForms.Interfaces.IFields.ConfirmedDateTime
    Public Property CustomerOrderNo As String = Nothing Implements WinForms.Interfaces.IFields.CustomerOrderNo
    Public Property DeliveryTotal As Decimal? = Nothing Implements WinForms.Interfaces.IFields.DeliveryTotal
    Public Property DiscountPercent As Decimal? = Nothing Implements WinForms.Interfaces.IFields.DiscountPercent
    Public Property GoodsTotal As Decimal? = Nothing Implements WinForms.Interfaces.IFields.GoodsTotal
    Public Property InvoicingInstructions As String = Nothing Implements WinForms.Interfaces.IFields.InvoicingInstructions
    Public Property IsServiceExchange As Boolean? = Nothing Implements WinForms.Interfaces.IFields.IsServiceExchange
    Public Property LegacyOrderNumber As String = Nothing Implements WinForms.Interfaces.IFields.LegacyOrderNumber
    Public Property OrderDateTime As Date? = Nothing Implements WinForms.Interfaces.IFields.OrderDateTime
    Public Property OrderNo As String = Nothing Implements WinForms.Interfaces.IFields.OrderNo
    Public Property OrderTotal As Decimal? = Nothing Implements WinForms.Interfaces.IFields.OrderTotal
    Public Property ProfitTotal As Decimal? = Nothing Implements WinForms.Interfaces.IFields.ProfitTotal
    Public Property QuotedByUID As Integer? = Nothing Implements WinForms.Interfaces.IFields.QuotedByUID
    Public Property QuotedDate As Date? = Nothing Implements WinForms.Interfaces.IFields.QuotedDate
    Public Property RequestedByContactID As Integer? = Nothing Implements WinForms.Interfaces.IFields.RequestedByContactID
    Public Property RequisitionByUID As Integer? = Nothing Implements WinForms.Interfaces.IFields.RequisitionByUID
    Public Property RequisitionDate As Date? = Nothing Implements WinForms.Interfaces.IFields.RequisitionDate
    Public Property SalesOrderID As Integer? = Nothing Implements WinForms.Interfaces.IFields.SalesOrderID
    Public Property ScheduledDeliveryDate As Date? = Nothing Implements WinForms.Interfaces.IFields.ScheduledDeliveryDate
    Public Property ScheduledExchangeReturnDate As Date? = Nothing Implements WinForms.Interfaces.IFields.ScheduledExchangeReturnDate
    Public Property SpecialInstructions As String = Nothing Implements WinForms.Interfaces.IFields.SpecialInstructions
    Public Property SupplierPriceTotal As Decimal? = Nothing Implements WinForms.Interfaces.IFields.SupplierPriceTotal

#End Region

#Region " Field Properties "

    ''' <summary>
    ''' Only ClientID in this group belongs to IFields. It holds the chosen client apart from the
    ''' selector's text.
    ''' </summary>
    Public Property ClientIDSelector_Label As Labels.Label
    Public Property ClientIDSelector As TextBoxes.NonMaskedTextBox
    Public Property ClientIDSelector_Button As Buttons.Button
    Public Property ClientID As Integer? Implements WinForms.Interfaces.IFields.ClientID
    Public Property OrderTypeIDComboBox_Label As Labels.Label
    Public Property OrderTypeIDComboBox As ComboBoxes.ComboBox

#End Region

End Class
End Namespace
