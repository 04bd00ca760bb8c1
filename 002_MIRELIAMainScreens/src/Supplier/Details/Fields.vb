' Builds, in one constructor, every control the supplier details screen exposes: header labels, a
' three-tab strip, action buttons, supplier and address text boxes, a contact filter and two grids
' for contacts and contact-log entries. Each control gets its caption and size, and most get a
' ControlPermissions security group or design permission type, which lets the CloudStreet
' framework decide what a user may see or change. Grid columns are shared properties of two nested
' structures and must be assigned before each Grid is created from that structure's type. The tab
' strip is built last from the three finished tabs and then given the stored configuration's key
' handlers.
Option Explicit On
Option Infer Off
Option Strict On

Imports MIRELIA.Common
Imports MIRELIA.Common.DAL.Silos
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers.StyleHelper
Imports CloudStreet.WinForms.Settings
Imports PinnedColumnPosition = Telerik.WinControls.UI.PinnedColumnPosition

Namespace Supplier.Details

#Region "Screen Fields"
''' <summary>
''' Each control is a settable public property created once in the constructor, so a caller can read
''' or replace any of them afterwards. Only HeaderPanelTitleLabel and HeaderPanelSubTitleLabel carry
''' Implements clauses; every other control is reachable only through the Fields type itself, not
''' through the IFields interface.
''' </summary>
Public Class Fields

    Implements Interfaces.IFields

    ''' <summary>
    ''' Configuration passed to the constructor. It cannot be reassigned after construction, and
    ''' within this class it is read only once, when it is handed to Tabs.UseCustomKeyHandlers at
    ''' the end of the constructor.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Title label, 14 point white text with the fixed caption "Supplier Details".
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Labels.Label Implements Interfaces.IFields.HeaderPanelTitleLabel

    ''' <summary>
    ''' Subtitle label, styled 12 point yellow but given no caption in the constructor, so its text
    ''' stays unset until something outside this class assigns it.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As Labels.Label Implements Interfaces.IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' Not part of the IFields contract, unlike the two labels above. Its caption is built once,
    ''' when the constructor runs, from the current user's display name and role, so it does not
    ''' track a later change of user unless the caption is set again.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Labels.Label

    ''' <summary>
    ''' This is the default screen id. The property is settable, so a caller
    ''' can replace it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 971

    ''' <summary>
    ''' Created at the very end of the constructor, after all three tabs exist, because the TabStrip
    ''' constructor takes the finished Tab objects in a list.
    ''' </summary>
    Public Property Tabs As TabStrip

    ''' <summary>
    ''' Every tab is secured under "Suppliers". The Name values "Main", "Contact" and "ContactLog"
    ''' matter: the tab strip is given "Main" as its second argument, which matches MainTab.Name, so
    ''' renaming that tab means changing the argument too.
    ''' </summary>
    Public Property MainTab As Tab
    Public Property ContactTab As Tab
    Public Property ContactLogTab As Tab

    ''' <summary>
    ''' The Main and Contact tabs each have their own Save/Cancel pair; ContactLogTab has none. Both
    ''' Save buttons are data actions secured under "Suppliers", while neither Cancel button sets
    ''' IsDataAction or a security group.
    ''' </summary>
    Public Property MainSaveButton As Buttons.Button
    Public Property MainCancelButton As Buttons.Button

    ''' <summary>
    ''' Same settings as MainSaveButton and MainCancelButton. Both Cancel buttons carry the Name
    ''' "CancelButton", so Name alone does not tell them apart, and neither Save button is given a
    ''' Name.
    ''' </summary>
    Public Property ContactSaveButton As Buttons.Button
    Public Property ContactCancelButton As Buttons.Button
    ''' <summary>
    ''' Delete and Add Supplier are 29 high like the Save/Cancel buttons, while the four buttons
    ''' below are 23 high, the same as the text boxes. The Delete caption has no ampersand, so
    ''' unlike "&amp;Add Supplier" it defines no access key.
    ''' </summary>
    Public Property DeleteButton As Buttons.Button
    Public Property AddSupplierButton As Buttons.Button
    ''' <summary>
    ''' Both Edit Address buttons are secured under "Contacts", not "Suppliers". Their captions put
    ''' the ampersand on different letters, D and I, so the two access keys do not collide.
    ''' </summary>
    Public Property Main_EditMainAddressButton As Buttons.Button
    Public Property Main_EditInvoiceAddressButton As Buttons.Button
    Public Property Contact_AddContactButton As Buttons.Button
    ''' <summary>
    ''' Secured under "Contact Log", the same group as the log grid's edit link column, while the
    ''' contact grid's edit link uses "Contacts" like Contact_AddContactButton.
    ''' </summary>
    Public Property ContactLog_AddContactLog_SupplierButton As Buttons.Button
    ''' <summary>
    ''' Marked IsFilter, which sets it apart from the data-entry boxes; its label is a separate
    ''' property with the caption "Contact:".
    ''' </summary>
    Public Property ContactLog_ContactIDFilterComboBox As ComboBox
    Public Property ContactLog_ContactIDFilterComboBox_Label As Labels.Label

    ''' <summary>
    ''' Record keys kept beside the controls. Integer? lets Nothing stand apart from every real key,
    ''' including 0, and all three start as Nothing; the constructor does not touch them.
    ''' </summary>
    Public Property InvoiceAddressID As Integer? = Nothing
    Public Property MainAddressID As Integer? = Nothing
    Public Property SupplierID As Integer? = Nothing

    ''' <summary>
    ''' Both region boxes get a label with the same caption "Region:", so only the property name
    ''' distinguishes the invoice one from the main one.
    ''' </summary>
    Public Property InvoiceRegionNameTextBox_Label As Labels.Label
    Public Property InvoiceRegionNameTextBox As NonMaskedTextBox
    Public Property MainRegionNameTextBox_Label As Labels.Label
    Public Property MainRegionNameTextBox As NonMaskedTextBox
    Public Property SupplierNameTextBox_Label As Labels.Label
    ''' <summary>
    ''' The only box marked IsRequired; its label caption ends in " *" to show this.
    ''' </summary>
    Public Property SupplierNameTextBox As NonMaskedTextBox
    Public Property SupplierNotesTextBox_Label As Labels.Label
    Public Property SupplierNotesTextBox As NonMaskedTextBox
    Public Property SupplierReferenceNumberTextBox_Label As Labels.Label
    Public Property SupplierReferenceNumberTextBox As NonMaskedTextBox
    Public Property TelephoneNumberTextBox_Label As Labels.Label
    Public Property TelephoneNumberTextBox As NonMaskedTextBox
    Public Property VATNumberTextBox_Label As Labels.Label
    Public Property VATNumberTextBox As NonMaskedTextBox

    ''' <summary>
    ''' Each address block has six boxes but only four labels: the second and third address lines
    ''' have no label property of their own, only Address1, County, Postcode and Town do.
    ''' </summary>
    Public Property InvoiceAddress1TextBox_Label As Labels.Label
    Public Property InvoiceAddress1TextBox As NonMaskedTextBox
    Public Property InvoiceAddress2TextBox As NonMaskedTextBox
    Public Property InvoiceAddress3TextBox As NonMaskedTextBox
    Public Property InvoiceCountyTextBox_Label As Labels.Label
    Public Property InvoiceCountyTextBox As NonMaskedTextBox
    Public Property InvoicePostcodeTextBox_Label As Labels.Label
    Public Property InvoicePostcodeTextBox As NonMaskedTextBox
    Public Property InvoiceTownTextBox_Label As Labels.Label
    Public Property InvoiceTownTextBox As NonMaskedTextBox

    Public Property MainAddress1TextBox_Label As Labels.Label
    Public Property MainAddress1TextBox As NonMaskedTextBox
    Public Property MainAddress2TextBox As NonMaskedTextBox
    Public Property MainAddress3TextBox As NonMaskedTextBox
    Public Property MainCountyTextBox_Label As Labels.Label
    Public Property MainCountyTextBox As NonMaskedTextBox
    Public Property MainPostcodeTextBox_Label As Labels.Label
    Public Property MainPostcodeTextBox As NonMaskedTextBox
    Public Property MainTownTextBox_Label As Labels.Label
    Public Property MainTownTextBox As NonMaskedTextBox

    ''' <summary>
    ''' Both grids are built from the shared column properties of ContactGrid_Columns and
    ''' ContactLogGrid_Columns, declared at the end of the class.
    ''' </summary>
    Public Property ContactGrid As Grid
    Public Property ContactLogGrid As Grid

    ''' <summary>
    ''' Steps run in a fixed order: headers, tabs with their Save/Cancel buttons, the remaining
    ''' buttons, the filter, text boxes, then grid columns, grids and the tab strip. The earlier
    ''' blocks do not read one another, but each Grid needs its column properties already assigned,
    ''' and the TabStrip needs all three tabs.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        ' Stored first, although nothing reads it until Tabs.UseCustomKeyHandlers in the last
        ' step.
        _cfg = configuration

        'Headers
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = GetFont(14, False, False),
            .ForeColor = Drawing.Color.White,
            .Caption = "Supplier Details"
        }
        ' Font arguments follow the title label's pattern: size, then the same two False flags;
        ' only the size (14, 12, 8.25) varies across the three header labels.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = GetFont(12, False, False),
            .ForeColor = Drawing.Color.Yellow
        }
        ' The caption joins display name and role with " - "; a display name "A" with role "B"
        ' gives "A - B". AutoSize is off and the text is aligned top-right, so the label's size
        ' comes from wherever it is placed, not from its text.
        HeaderPanelUserInfoLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = WFSV.CurrentUser.DisplayName & " - " & WFSV.CurrentUser.UserRole,
            .AutoSize = False,
            .Font = GetFont(8.25F, False, False),
            .ForeColor = Drawing.Color.White,
            .TextAlignment = Drawing.ContentAlignment.TopRight
        }

        'Tabs
        MainTab = New Tab With {.Name = "Main", .Caption = "Main Details"}
        ' All three tabs carry the same security group, so a user without "Suppliers" rights is
        ' treated the same for each tab.
        MainTab.ControlPermissions.SecurityGroup = "Suppliers"
        ' Height 29 and DefaultTabStop False are shared by all four Save/Cancel buttons. The
        ' ampersands make C and S the access keys, and the Contact tab's pair reuses the same two
        ' letters.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' IsDataAction is set on both Save buttons, Delete, Add Supplier and the four Edit/Add
        ' buttons, but never on a Cancel button.
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Suppliers"

        ' The Contact tab repeats the Main tab's construction step for step, with its own
        ' Save/Cancel buttons.
        ContactTab = New Tab With {.Name = "Contact", .Caption = "Contacts"}
        ContactTab.ControlPermissions.SecurityGroup = "Suppliers"
        ContactCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ContactSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ContactSaveButton.ControlPermissions.SecurityGroup = "Suppliers"

        ' The Contact Log tab gets no Save or Cancel button; its only shown action is
        ' ContactLog_AddContactLog_SupplierButton, beside the contact filter.
        ContactLogTab = New Tab With {.Name = "ContactLog", .Caption = "Contact Log"}
        ContactLogTab.ControlPermissions.SecurityGroup = "Suppliers"

        'Buttons
        DeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Delete Supplier", .Name = "Delete", .Height = 29, .IsDataAction = True}
        ' Both supplier-level buttons fall under "Suppliers", the same group as the tabs and Save
        ' buttons.
        DeleteButton.ControlPermissions.SecurityGroup = "Suppliers"
        AddSupplierButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "&Add Supplier", .Name = "AddSupplier", .Height = 29, .IsDataAction = True}
        AddSupplierButton.ControlPermissions.SecurityGroup = "Suppliers"

        ' "E&dit" gives this button D as its access key; the invoice button uses "Ed&it" for I.
        Main_EditMainAddressButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "E&dit Address", .Name = "EditMainAddress", .Height = 23, .IsDataAction = True}
        Main_EditMainAddressButton.ControlPermissions.SecurityGroup = "Contacts"

        Main_EditInvoiceAddressButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Ed&it Address", .Name = "EditInvoiceAddress", .Height = 23, .IsDataAction = True}
        Main_EditInvoiceAddressButton.ControlPermissions.SecurityGroup = "Contacts"

        ' Its caption puts the access key on O, keeping it clear of the A already used by "&Add
        ' Supplier".
        Contact_AddContactButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Add C&ontact", .Name = "AddContact", .Height = 23, .IsDataAction = True}
        Contact_AddContactButton.ControlPermissions.SecurityGroup = "Contacts"

        ContactLog_AddContactLog_SupplierButton = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = "Add Contact Lo&g", .Name = "AddContactLog_Supplier", .Height = 23, .IsDataAction = True}
        ContactLog_AddContactLog_SupplierButton.ControlPermissions.SecurityGroup = "Contact Log"

        ' The filter box and its label carry no security group and use a design permission of
        ' Enabled.
        ContactLog_ContactIDFilterComboBox = New ComboBox With {.Name = "ContactLog_ContactIDFilterComboBox", .IsFilter = True, .Height = 23}
        ' With no security group set, the only permission these two controls receive is this
        ' design permission type.
        ContactLog_ContactIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ContactLog_ContactIDFilterComboBox_Label = New Labels.Label With {.Caption = "Contact:"}
        ContactLog_ContactIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

        'Text Boxes
        InvoiceRegionNameTextBox = New NonMaskedTextBox With {.Name = "InvoiceRegionNameTextBox", .Height = 23}
        ' Like every box and label in this section, secured under "Suppliers"; only the design
        ' permission type differs between groups of boxes.
        InvoiceRegionNameTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        ' The region box and every address box use PermissionType.ReadOnly and have no MaxLength. The
        ' supplier's own fields use Enabled and each has a MaxLength.
        InvoiceRegionNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        InvoiceRegionNameTextBox_Label = New Labels.Label With {.Caption = "Region:"}
        InvoiceRegionNameTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        ' The main region box mirrors the invoice one exactly: same height, group and ReadOnly
        ' design permission, and no MaxLength.
        MainRegionNameTextBox = New NonMaskedTextBox With {.Name = "MainRegionNameTextBox", .Height = 23}
        MainRegionNameTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        MainRegionNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MainRegionNameTextBox_Label = New Labels.Label With {.Caption = "Region:"}
        MainRegionNameTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        ' MaxLength 100 bounds the name. The caption's " *" is plain text, so it has to be kept in
        ' step by hand if IsRequired changes.
        SupplierNameTextBox = New NonMaskedTextBox With {.Name = "SupplierNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
        SupplierNameTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        SupplierNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        SupplierNameTextBox_Label = New Labels.Label With {.Caption = "Supplier Name: *"}
        SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        ' Multi-line with the largest limit here, 2000 characters, yet still given height 23 like
        ' the single-line boxes.
        SupplierNotesTextBox = New NonMaskedTextBox With {.Name = "SupplierNotesTextBox", .MaxLength = 2000, .IsMultiLine = True, .Height = 23}
        SupplierNotesTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        SupplierNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        SupplierNotesTextBox_Label = New Labels.Label With {.Caption = "Notes:"}
        SupplierNotesTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        ' MaxLength 8 is the tightest limit of the editable boxes; telephone and VAT numbers allow
        ' 50.
        SupplierReferenceNumberTextBox = New NonMaskedTextBox With {.Name = "SupplierReferenceNumberTextBox", .MaxLength = 8, .Height = 23}
        SupplierReferenceNumberTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        SupplierReferenceNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        SupplierReferenceNumberTextBox_Label = New Labels.Label With {.Caption = "Supplier Reference:"}
        SupplierReferenceNumberTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        TelephoneNumberTextBox = New NonMaskedTextBox With {.Name = "TelephoneNumberTextBox", .MaxLength = 50, .Height = 23}
        TelephoneNumberTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        TelephoneNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        TelephoneNumberTextBox_Label = New Labels.Label With {.Caption = "Telephone No:"}
        TelephoneNumberTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        VATNumberTextBox = New NonMaskedTextBox With {.Name = "VATNumberTextBox", .MaxLength = 50, .Height = 23}
        VATNumberTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        VATNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        VATNumberTextBox_Label = New Labels.Label With {.Caption = "VAT No:"}
        VATNumberTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        ' The invoice and main address blocks are built in the same order with identical settings
        ' (ReadOnly design permission, no MaxLength, "Suppliers" group); only names and the first
        ' label's caption differ.
        InvoiceAddress1TextBox = New NonMaskedTextBox With {.Name = "InvoiceAddress1TextBox", .Height = 23}
        InvoiceAddress1TextBox.ControlPermissions.SecurityGroup = "Suppliers"
        InvoiceAddress1TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        InvoiceAddress1TextBox_Label = New Labels.Label With {.Caption = "Invoice Address:"}
        InvoiceAddress1TextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        InvoiceAddress2TextBox = New NonMaskedTextBox With {.Name = "InvoiceAddress2TextBox", .Height = 23}
        InvoiceAddress2TextBox.ControlPermissions.SecurityGroup = "Suppliers"
        InvoiceAddress2TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        InvoiceAddress3TextBox = New NonMaskedTextBox With {.Name = "InvoiceAddress3TextBox", .Height = 23}
        InvoiceAddress3TextBox.ControlPermissions.SecurityGroup = "Suppliers"
        InvoiceAddress3TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        InvoiceCountyTextBox = New NonMaskedTextBox With {.Name = "InvoiceCountyTextBox", .Height = 23}
        InvoiceCountyTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        InvoiceCountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        InvoiceCountyTextBox_Label = New Labels.Label With {.Caption = "County:"}
        InvoiceCountyTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        InvoicePostcodeTextBox = New NonMaskedTextBox With {.Name = "InvoicePostcodeTextBox", .Height = 23}
        InvoicePostcodeTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        InvoicePostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        InvoicePostcodeTextBox_Label = New Labels.Label With {.Caption = "Postcode:"}
        InvoicePostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        InvoiceTownTextBox = New NonMaskedTextBox With {.Name = "InvoiceTownTextBox", .Height = 23}
        InvoiceTownTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        InvoiceTownTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        InvoiceTownTextBox_Label = New Labels.Label With {.Caption = "Town:"}
        InvoiceTownTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        ' Mirrors the invoice address block, with "Main Address:" as the first label's caption.
        MainAddress1TextBox = New NonMaskedTextBox With {.Name = "MainAddress1TextBox", .Height = 23}
        MainAddress1TextBox.ControlPermissions.SecurityGroup = "Suppliers"
        MainAddress1TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MainAddress1TextBox_Label = New Labels.Label With {.Caption = "Main Address:"}
        MainAddress1TextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        MainAddress2TextBox = New NonMaskedTextBox With {.Name = "MainAddress2TextBox", .Height = 23}
        MainAddress2TextBox.ControlPermissions.SecurityGroup = "Suppliers"
        MainAddress2TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        MainAddress3TextBox = New NonMaskedTextBox With {.Name = "MainAddress3TextBox", .Height = 23}
        MainAddress3TextBox.ControlPermissions.SecurityGroup = "Suppliers"
        MainAddress3TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        MainCountyTextBox = New NonMaskedTextBox With {.Name = "MainCountyTextBox", .Height = 23}
        MainCountyTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        MainCountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MainCountyTextBox_Label = New Labels.Label With {.Caption = "County:"}
        MainCountyTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        MainPostcodeTextBox = New NonMaskedTextBox With {.Name = "MainPostcodeTextBox", .Height = 23}
        MainPostcodeTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        MainPostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MainPostcodeTextBox_Label = New Labels.Label With {.Caption = "Postcode:"}
        MainPostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        MainTownTextBox = New NonMaskedTextBox With {.Name = "MainTownTextBox", .Height = 23}
        MainTownTextBox.ControlPermissions.SecurityGroup = "Suppliers"
        MainTownTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MainTownTextBox_Label = New Labels.Label With {.Caption = "Town:"}
        MainTownTextBox_Label.ControlPermissions.SecurityGroup = "Suppliers"

        'Grids
        ContactGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The six COLUMN_ entries are built identically for both grids: Text type, Hidden, no
        ' caption and no security group, and named by string literals rather than DAL field
        ' constants.
        ContactGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Differs from its hidden siblings only by the fourth argument, 21, and left pinning; it
        ' remains Hidden by design.
        ContactGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Column names here come from Common.DAL.Silos.Contact.Fields constants. All eleven
        ' entries in this block are Hidden; ClientID, ContactID, SupplierID and TitleID are
        ' Integer, IsActive is CheckBox and the rest are Text.
        ContactGrid_Columns.ClientID = New GridColumn(Common.DAL.Silos.Contact.Fields.CLIENTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.ContactID = New GridColumn(Common.DAL.Silos.Contact.Fields.CONTACTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.FaxNo = New GridColumn(Common.DAL.Silos.Contact.Fields.FAXNO, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.FirstName = New GridColumn(Common.DAL.Silos.Contact.Fields.FIRSTNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.HomePhone = New GridColumn(Common.DAL.Silos.Contact.Fields.HOMEPHONE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.IsActive = New GridColumn(Common.DAL.Silos.Contact.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.LastName = New GridColumn(Common.DAL.Silos.Contact.Fields.LASTNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.MobilePhone = New GridColumn(Common.DAL.Silos.Contact.Fields.MOBILEPHONE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.Notes = New GridColumn(Common.DAL.Silos.Contact.Fields.NOTES, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' ContactGrid_Columns and ContactLogGrid_Columns both have a SupplierID property; each
        ' belongs to its own structure and is assigned separately.
        ContactGrid_Columns.SupplierID = New GridColumn(Common.DAL.Silos.Contact.Fields.SUPPLIERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.TitleID = New GridColumn(Common.DAL.Silos.Contact.Fields.TITLEID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' First visible column: pinned left, ReadOnly, caption "Contact", secured under
        ' "Suppliers". The 101 after the four Boolean flags also appears on the log grid's
        ' ContactName column; other visible text columns pass 50 or 100 there.
        ContactGrid_Columns.ContactShortName = New GridColumn(Common.DAL.Silos.Contact.Fields.CONTACTSHORTNAME, ColumnType.Text, "Contact", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 101, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' A size-5 separator, also pinned left, so it belongs to the same left pinned group as
        ' ContactShortName.
        ContactGrid_Columns.PostSeparator27212 = New GridColumn("PostSeparator27212", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Position, Department and OfficePhone share one pattern: unpinned, ReadOnly, "Suppliers"
        ' group and 50 after the flags; OfficePhone is captioned "Phone".
        ContactGrid_Columns.Position = New GridColumn(Common.DAL.Silos.Contact.Fields.POSITION, ColumnType.Text, "Position", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.Department = New GridColumn(Common.DAL.Silos.Contact.Fields.DEPARTMENT, ColumnType.Text, "Department", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.OfficePhone = New GridColumn(Common.DAL.Silos.Contact.Fields.OFFICEPHONE, ColumnType.Text, "Phone", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Same pattern as the three columns above except for 100 in place of 50 after the flags.
        ContactGrid_Columns.EmailAddress = New GridColumn(Common.DAL.Silos.Contact.Fields.EMAILADDRESS, ColumnType.Text, "Email Address", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Unpinned separator, unlike the left and right ones, placed between the text columns and
        ' the four unpinned flag columns.
        ContactGrid_Columns.PreSeparator27227 = New GridColumn("PreSeparator27227", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The flag columns use PermissionType.Enabled where the text columns use ReadOnly. They are
        ' centred, and vbCrLf splits each header over two lines to fit a width of 60.
        ContactGrid_Columns.IsInstallationContact = New GridColumn(Common.DAL.Silos.Contact.Fields.ISINSTALLATIONCONTACT, ColumnType.CheckBox, "Installation" & vbCrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.IsInvoiceContact = New GridColumn(Common.DAL.Silos.Contact.Fields.ISINVOICECONTACT, ColumnType.CheckBox, "Invoice" & vbCrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.IsSalesContact = New GridColumn(Common.DAL.Silos.Contact.Fields.ISSALESCONTACT, ColumnType.CheckBox, "Sales" & vbCrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.IsTechnicalContact = New GridColumn(Common.DAL.Silos.Contact.Fields.ISTECHNICALCONTACT, ColumnType.CheckBox, "Technical" & vbCrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' From here every column is pinned right: this size-5 separator, the key-contact flag and
        ' the edit link.
        ContactGrid_Columns.PreSeparator27229 = New GridColumn("PreSeparator27229", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Identical to the four flag columns above apart from being pinned right.
        ContactGrid_Columns.IsKeyContact = New GridColumn(Common.DAL.Silos.Contact.Fields.ISKEYCONTACT, ColumnType.CheckBox, "Key" & vbCrLf & "Contact?", 60, PinnedColumnPosition.Right, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Link column with the caption ">>" and size 29, secured under "Contacts". It is the only
        ' ContactGrid column passing True as the first Boolean flag, and its name is a literal
        ' string, not a DAL field.
        ContactGrid_Columns.EditContactButton = New GridColumn("CONTACTGRID_EDITCONTACTBUTTON", ColumnType.HyperLink, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Contacts", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Created only after every ContactGrid_Columns property is set, so the shared properties
        ' hold definitions rather than Nothing when the grid receives the structure's type.
        ' CONTACTID is passed as the third argument; of the six Booleans after Enabled, only the
        ' fifth is True.
        ContactGrid = New Grid("ContactGrid", GetType(ContactGrid_Columns), Common.DAL.Silos.Contact.Fields.CONTACTID, PermissionType.Enabled, False, False, False, False, True, False, "Suppliers", False, Nothing, Nothing, Nothing, False, False)

        ' Same six hidden bookkeeping columns as ContactGrid, rebuilt as separate objects on
        ' ContactLogGrid_Columns.
        ContactLogGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' ContactLog.Fields is reached through the MIRELIA.Common.DAL.Silos import, whereas the
        ' contact grid spells out the full Common.DAL.Silos.Contact.Fields path.
        ContactLogGrid_Columns.ContactID = New GridColumn(ContactLog.Fields.CONTACTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.ContactLogID = New GridColumn(ContactLog.Fields.CONTACTLOGID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.SupplierID = New GridColumn(ContactLog.Fields.SUPPLIERID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' The last of the four hidden Integer columns; every visible log column after it is
        ' ReadOnly and secured under "Suppliers".
        ContactLogGrid_Columns.TrafficLightID = New GridColumn(ContactLog.Fields.TRAFFICLIGHTID, ColumnType.Integer, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' A Text column given two identical format strings: two-digit day, abbreviated month name,
        ' four-digit year, then 24-hour hours and minutes. Width 140 and centred, the same as
        ' CompletedDateTime.
        ContactLogGrid_Columns.AddedDateTime = New GridColumn(ContactLog.Fields.ADDEDDATETIME, ColumnType.Text, "Logged Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ' vbCrLf splits the header over two lines; 4 after the flags, shared with
        ' ActionByUserInitials.
        ContactLogGrid_Columns.AddedByUserInitials = New GridColumn(ContactLog.Fields.ADDEDBYUSERINITIALS, ColumnType.Text, "Logged" & vbCrLf & "By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 4, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.Subject = New GridColumn(ContactLog.Fields.SUBJECT, ColumnType.Text, "Subject", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.ContactName = New GridColumn(ContactLog.Fields.CONTACTNAME, ColumnType.Text, "Contact", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 101, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Date-only version of the format above, at width 90.
        ContactLogGrid_Columns.ActionDate = New GridColumn(ContactLog.Fields.ACTIONDATE, ColumnType.Text, "Action Due", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)
        ContactLogGrid_Columns.ActionByUserInitials = New GridColumn(ContactLog.Fields.ACTIONBYUSERINITIALS, ColumnType.Text, "Action" & vbCrLf & "By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 4, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Passes 15 after the flags; ContactLogStatusName passes 9 and Subject passes 50.
        ContactLogGrid_Columns.ActionPriorityName = New GridColumn(ContactLog.Fields.ACTIONPRIORITYNAME, ColumnType.Text, "Priority", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.CompletedDateTime = New GridColumn(ContactLog.Fields.COMPLETEDDATETIME, ColumnType.Text, "Completed Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)
        ContactLogGrid_Columns.ContactLogStatusName = New GridColumn(ContactLog.Fields.CONTACTLOGSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 9, Nothing, Nothing, "Suppliers", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Same shape as the contact grid's edit link (">>", size 29, pinned right, first flag
        ' True), but secured under "Contact Log" like the add-log button.
        ContactLogGrid_Columns.EditContactLog_SupplierButton = New GridColumn("CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON", ColumnType.HyperLink, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, Drawing.ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Built after its columns are assigned, for the same reason as ContactGrid. CONTACTLOGID
        ' is passed as the third argument; of the six Booleans after Enabled, only the third is
        ' True, where ContactGrid sets the fifth.
        ContactLogGrid = New Grid("ContactLogGrid", GetType(ContactLogGrid_Columns), ContactLog.Fields.CONTACTLOGID, PermissionType.Enabled, False, False, True, False, False, False, "Suppliers", False, Nothing, Nothing, Nothing, False, False)

        ' Tabs appear in list order: Main, Contact, Contact Log. The second argument "Main" equals
        ' MainTab.Name.
        Tabs = New TabStrip(New List(Of Tab) From {MainTab, ContactTab, ContactLogTab}, "Main")
        ' Must follow the TabStrip construction; this is the only place the stored configuration
        ' is read.
        Tabs.UseCustomKeyHandlers(_cfg)

    End Sub

    ''' <summary>
    ''' Never instantiated; it only groups Shared GridColumn properties. Because they are Shared,
    ''' every Fields instance writes the same slots, so constructing a second Fields reassigns them
    ''' and they always hold the most recently built set.
    ''' </summary>
    Friend Structure ContactGrid_Columns

#Region "Grid - Bound Columns"

        ''' <summary>
        ''' The six bookkeeping properties, assigned with Hidden permission in the constructor.
        ''' </summary>
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Hidden data columns bound to Contact.Fields names.
        ''' </summary>
        Public Shared Property ClientID As GridColumn
        Public Shared Property ContactID As GridColumn
        Public Shared Property FaxNo As GridColumn
        Public Shared Property FirstName As GridColumn
        Public Shared Property HomePhone As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property LastName As GridColumn
        Public Shared Property MobilePhone As GridColumn
        Public Shared Property Notes As GridColumn
        Public Shared Property SupplierID As GridColumn
        Public Shared Property TitleID As GridColumn

        ''' <summary>
        ''' First of the visible columns; in the constructor it is the only one besides the
        ''' separator pinned left.
        ''' </summary>
        Public Shared Property ContactShortName As GridColumn

        ''' <summary>
        ''' Separator properties keep the numeric suffixes used as their column names in the
        ''' constructor, so renaming one means changing both the property and its name string.
        ''' </summary>
        Public Shared Property PostSeparator27212 As GridColumn
        Public Shared Property Position As GridColumn
        Public Shared Property Department As GridColumn
        Public Shared Property OfficePhone As GridColumn
        Public Shared Property EmailAddress As GridColumn

        Public Shared Property PreSeparator27227 As GridColumn
        Public Shared Property IsInstallationContact As GridColumn
        Public Shared Property IsInvoiceContact As GridColumn
        Public Shared Property IsSalesContact As GridColumn
        Public Shared Property IsTechnicalContact As GridColumn

        Public Shared Property PreSeparator27229 As GridColumn
        Public Shared Property IsKeyContact As GridColumn

        ''' <summary>
        ''' Assigned after all data columns; its column name is the literal
        ''' "CONTACTGRID_EDITCONTACTBUTTON".
        ''' </summary>
        Public Shared Property EditContactButton As GridColumn

#End Region

    End Structure

    ''' <summary>
    ''' Same shared-property pattern as ContactGrid_Columns. Names such as COLUMN_ISVALID, ContactID
    ''' and SupplierID repeat, but each belongs to its own structure and holds its own GridColumn.
    ''' </summary>
    Friend Structure ContactLogGrid_Columns

#Region "Grid - Bound Columns"

        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn

        ''' <summary>
        ''' Four hidden Integer keys, ContactID, ContactLogID, SupplierID and TrafficLightID,
        ''' followed by the visible ReadOnly columns.
        ''' </summary>
        Public Shared Property ContactID As GridColumn
        Public Shared Property ContactLogID As GridColumn
        Public Shared Property SupplierID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        Public Shared Property AddedDateTime As GridColumn
        Public Shared Property AddedByUserInitials As GridColumn
        Public Shared Property Subject As GridColumn
        Public Shared Property ContactName As GridColumn
        Public Shared Property ActionDate As GridColumn
        Public Shared Property ActionByUserInitials As GridColumn
        Public Shared Property ActionPriorityName As GridColumn
        Public Shared Property CompletedDateTime As GridColumn
        Public Shared Property ContactLogStatusName As GridColumn

        ''' <summary>
        ''' Its column name is the literal "CONTACTLOGGRID_EDITCONTACTLOG_SUPPLIERBUTTON", matching
        ''' the pattern of the contact grid's edit link.
        ''' </summary>
        Public Shared Property EditContactLog_SupplierButton As GridColumn

#End Region

    End Structure

End Class
#End Region

End Namespace
