' Gathers the sales order editor's controls together with nullable values that mirror a sales
' order record. The header title, subtitle and the save and cancel buttons are exposed through the
' IFields interface so shared editor code can reach them. The constructor fixes captions, sizes
' and permission settings; several controls are tied to the "Sales" security group. The entity
' properties start as Nothing, so a field that was never set can be told apart from a zero, false
' or empty value.
Imports CloudStreet
Imports CloudStreet.WinForms.Controls

Namespace SalesOrder.Editor
''' <summary>
''' Holds the sales order editor's controls and the nullable entity values.
''' The constructor builds every header, button and field control except the user info label.
''' </summary>
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

#Region "Constructor"

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title starts with the add caption; nothing in this class changes it for an existing
        ' order.
        HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {
            .Font = WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Add Order"
        }

        HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {
            .Font = WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        MainCancelButton = New WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
        }

        ' Unlike the cancel button, the save button gets no Name but is marked as a data action
        ' and placed in the "Sales" security group.
        MainSaveButton = New WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Caption = "&Save",
            .Height = 29,
            .DefaultTabStop = False
        }
        MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

        ' The ">>" selector button is a data action in the same "Sales" group as the save button,
        ' so both fall under that group's permissions.
        ClientIDSelector_Button = New WinForms.Controls.Buttons.Button With {.Caption = ">>", .IsDataAction = True}
        ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Sales"

        ClientIDSelector = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.IsRequired = True, .Name = "ClientIDSelector"}
        ClientIDSelector.ControlPermissions.SecurityGroup = "Sales"
        ' The client text box gets the ReadOnly design permission type, while the order type combo
        ' below gets Enabled, so the two required fields get different permission types within the
        ' same group.
        ClientIDSelector.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.ReadOnly
        ' The trailing asterisk in the caption matches IsRequired on the selector, and the order
        ' type label follows the same pattern.
        ClientIDSelector_Label = New WinForms.Controls.Labels.Label With {.Caption = "Client: *"}
        ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Sales"
        ' Both the Name and the required flag are set here, and the height is fixed at 23 rather
        ' than left to the control.
        OrderTypeIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "OrderTypeIDComboBox", .IsRequired = True, .Height = 23}
        OrderTypeIDComboBox.ControlPermissions.SecurityGroup = "Sales"
        OrderTypeIDComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.Enabled
        OrderTypeIDComboBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Order Type: *"}
        OrderTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"
    End Sub

#End Region

#Region " Header "

    Public Property HeaderPanelTitleLabel As Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' This label does not implement an IFields member, and the constructor never assigns it, so it
    ''' stays Nothing until other code sets it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Labels.Label
    ''' <summary>
    ''' This value is nullable but starts with a fixed number, unlike the entity properties below,
    ''' which all start as Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 1019

#End Region

#Region " Save & Cancel Button "

    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button

#End Region

#Region " Entity Properties "

    ''' <summary>
    ''' Dates, user IDs, flags and totals use nullable types, and text fields default to Nothing
    ''' rather than an empty string, so "not loaded" stays distinct from a real value.
    ''' </summary>
    Public Property ActualDeliveryDate As Date? = Nothing
    Public Property ActualExchangeReturnDate As Date? = Nothing
    Public Property CancelledByUID As Integer? = Nothing
    Public Property CancelledDateTime As Date? = Nothing
    Public Property ConfirmedByUID As Integer? = Nothing
    Public Property ConfirmedDateTime As Date? = Nothing
    Public Property CustomerOrderNo As String = Nothing
    Public Property DeliveryTotal As Decimal? = Nothing
    Public Property DiscountPercent As Decimal? = Nothing
    Public Property GoodsTotal As Decimal? = Nothing
    Public Property InvoicingInstructions As String = Nothing
    Public Property IsServiceExchange As Boolean? = Nothing
    Public Property LegacyOrderNumber As String = Nothing
    Public Property OrderDateTime As Date? = Nothing
    Public Property OrderNo As String = Nothing
    Public Property OrderTotal As Decimal? = Nothing
    Public Property ProfitTotal As Decimal? = Nothing
    Public Property QuotedByUID As Integer? = Nothing
    Public Property QuotedDate As Date? = Nothing
    Public Property RequestedByContactID As Integer? = Nothing
    Public Property RequisitionByUID As Integer? = Nothing
    Public Property RequisitionDate As Date? = Nothing
    Public Property SalesOrderID As Integer? = Nothing
    Public Property ScheduledDeliveryDate As Date? = Nothing
    Public Property ScheduledExchangeReturnDate As Date? = Nothing
    Public Property SpecialInstructions As String = Nothing
    Public Property SupplierPriceTotal As Decimal? = Nothing

#End Region

#Region " Field Properties "

    ''' <summary>
    ''' ClientID holds the chosen client apart from the
    ''' selector's text.
    ''' </summary>
    Public Property ClientIDSelector_Label As Labels.Label
    Public Property ClientIDSelector As TextBoxes.NonMaskedTextBox
    Public Property ClientIDSelector_Button As Buttons.Button
    ''' <summary>
    ''' There is no initializer, so the value is Nothing until a client is chosen.
    ''' </summary>
    Public Property ClientID As Integer?
    Public Property OrderTypeIDComboBox_Label As Labels.Label
    Public Property OrderTypeIDComboBox As ComboBoxes.ComboBox

#End Region

End Class
End Namespace
