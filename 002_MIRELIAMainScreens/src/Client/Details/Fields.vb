' Builds every header label, tab, command button, edit control and grid column definition for the
' client details screen in one constructor pass, and exposes each as a public property for the
' screen's other code to lay out and bind. The constructor stores the configuration first. It then
' creates, in order, the header labels, the tabs with their Cancel and Save buttons, the command
' buttons, the Main-tab field controls and the columns of the two grids. Only at the end does it
' put the three tabs into the TabStrip and apply the configuration's key handlers to it.
' Permissions are set on each control as a security group name and, for edit controls, a design
' permission type. Grid columns are held in shared properties of two nested structures, so each
' construction of this class reassigns the column definitions that every instance sees through
' them.
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Layout.Tabs
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Settings
Imports Telerik.WinControls.UI
Imports CloudStreet.WinForms.Base
Imports CloudStreet.WinForms.Screens

Namespace Client.Details
''' <summary>
''' Holds every control and grid definition for the client details screen. The constructor builds
''' them all at once.
''' </summary>
Public Class Fields
    Implements IFields

#Region "Constructor"

    ''' <summary>
    ''' Kept only so the last step of the constructor can pass it to Tabs.UseCustomKeyHandlers.
    ''' Being ReadOnly, it can be assigned only here or in the constructor, and the constructor
    ''' assigns it before anything else.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Takes the screen configuration and creates every control and column in a fixed order. The
    ''' TabStrip comes last because it needs all three Tab objects, and its key handlers need _cfg,
    ''' which is assigned first. Property initialisers such as AppScreenID = 967 and the Nothing
    ''' defaults of the ID properties run before this body, so they are already in place when it
    ''' starts.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        ' Setup screen configuration
        _cfg = configuration
#End Region

#Region "Main Structures"

#Region "HeaderPanel"

        ' The overall screen title
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Client Details"}

        ' The sub title for the header (This will be updated dynamically as the screen progresses.  Normally, it is used
        ' as the major object being modified, ie: the name of the Client, hence a different colour.
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' User/Role display
        HeaderPanelUserInfoLabel = New Label() With {.Caption = WFSV.CurrentUser.DisplayName + " - " + WFSV.CurrentUser.UserRole, .AutoSize = False,
                                                     .Font = StyleHelper.GetFont(8.25F, False, False), .ForeColor = Color.White,
                                                     .TextAlignment = ContentAlignment.TopRight}

#End Region

#Region "Tabs"

        ' Setup the standard tab strip as declared in the base view.

        ' Details Tab
        MainTab = New Tab() With {.Name = "Main", .Caption = "Main Details"}
        ' Every tab gets the Clients security group. Only the Main and Contact tabs also get a
        ' Cancel and Save pair here; ContactLogTab gets no buttons of its own.
        MainTab.ControlPermissions.SecurityGroup = "Clients"

        ' The Cancel buttons get no security group, while each Save button gets the Clients group.
        ' The ampersand marks the access key, so this caption gives C and the Save caption gives
        ' S. DefaultTabStop False is set on both, so neither is given a default tab stop.
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Unlike the Cancel button beside it, this Save button has no Name set. IsDataAction is
        ' set on every Save, Add, Delete and Edit button in this constructor and never on a Cancel
        ' button.
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Clients"

        ' Contact Tab
        ContactTab = New Tab() With {.Name = "Contact", .Caption = "Contacts"}
        ' Gets the same Clients group as MainTab and ContactLogTab, so all three tabs share one
        ' group for their own permission check.
        ContactTab.ControlPermissions.SecurityGroup = "Clients"

        ' Mirrors the Main tab pair exactly, with the same Name "CancelButton", captions, height
        ' 29 and DefaultTabStop False. A lookup by the Name "CancelButton" therefore matches two
        ' buttons, and both pairs use the same C and S access keys.
        ContactCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Cancel", .Height = 29, .DefaultTabStop = False}
        ' Like MainSaveButton, this Save button has no Name, so the two Save buttons can be told
        ' apart only by the property that holds them.
        ContactSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ContactSaveButton.ControlPermissions.SecurityGroup = "Clients"

        ' ContactLog Tab
        ContactLogTab = New Tab() With {.Name = "ContactLog", .Caption = "Contact Log"}
        ' This tab keeps the Clients group, even though its add button and its grid's edit-button
        ' column use the separate "Contact Log" group.
        ContactLogTab.ControlPermissions.SecurityGroup = "Clients"

#End Region

#Region "Standard Command Buttons"

        ' Delete Button
        DeleteButton = New Button() With {.Caption = "Delete Client", .Name = "Delete", .Height = 29, .IsDataAction = True}
        ' Delete and Add Client use height 29, like the Save and Cancel buttons on the tabs. The
        ' in-tab action buttons further down use 23.
        DeleteButton.ControlPermissions.SecurityGroup = "Clients"

        ' Add Button
        AddClientButton = New Button() With {.Caption = "&Add Client", .Name = "AddClient", .Height = 29, .IsDataAction = True}
        ' "&Add Client" gives A as the access key. With Delete it is one of the two standard
        ' command buttons, and both are data actions in the Clients group.
        AddClientButton.ControlPermissions.SecurityGroup = "Clients"

#End Region

#Region "Command Buttons and Non-Edit Related Controls"

        ' Both address-edit buttons are in the Contacts security group rather than Clients. Access
        ' to them follows the Contacts permissions, even though the address boxes they relate to
        ' are in the Clients group.
        Main_EditMainAddressButton = New Button() With {.Caption = "E&dit Address", .Name = "EditMainAddress", .Height = 23, .IsDataAction = True}
        Main_EditMainAddressButton.ControlPermissions.SecurityGroup = "Contacts"

        Main_EditInvoiceAddressButton = New Button() With {.Caption = "Ed&it Address", .Name = "EditInvoiceAddress", .Height = 23, .IsDataAction = True}
        Main_EditInvoiceAddressButton.ControlPermissions.SecurityGroup = "Contacts"

        ' "Add C&ontact" uses O as its access key, so it does not share C with
        ' ContactCancelButton. It is in the Contacts group, the same as the contact grid's
        ' edit-button column.
        Contact_AddContactButton = New Button() With {.Caption = "Add C&ontact", .Name = "AddContact", .Height = 23, .IsDataAction = True}
        Contact_AddContactButton.ControlPermissions.SecurityGroup = "Contacts"

        ' Uses the "Contact Log" group, the same group as EditContactLog_ClientButton at the end
        ' of the contact log grid, so adding and editing log entries come under one permission
        ' group.
        ContactLog_AddContactLog_ClientButton = New Button() With {.Caption = "Add Contact Lo&g", .Name = "AddContactLog_Client", .Height = 23, .IsDataAction = True}
        ContactLog_AddContactLog_ClientButton.ControlPermissions.SecurityGroup = "Contact Log"

        ' This combo box is marked IsFilter and Enabled at design, but gets no security group,
        ' unlike the Main-tab field controls. Its label also gets Enabled rather than a group. No
        ' items or data source are given to it here.
        ContactLog_ContactIDFilterComboBox = New ComboBox() With {.Name = "ContactLog_ContactIDFilterComboBox", .IsFilter = True, .Height = 23}
        ContactLog_ContactIDFilterComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ContactLog_ContactIDFilterComboBox_Label = New Label() With {.Caption = "Contact:"}
        ContactLog_ContactIDFilterComboBox_Label.ControlPermissions.DesignPermissionType = PermissionType.Enabled

#End Region

#Region "Client Fields - Main Tab"

        ' Field Controls
        ApplicationCodeTextBox = New NonMaskedTextBox() With {.Name = "ApplicationCodeTextBox", .MaxLength = 50, .Height = 23}
        ' Each editable field pairs a SecurityGroup with DesignPermissionType.Enabled, while its
        ' label gets only the group. New fields should follow the same pattern.
        ApplicationCodeTextBox.ControlPermissions.SecurityGroup = "Clients"
        ApplicationCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ApplicationCodeTextBox_Label = New Label() With {.Caption = "Application Code:"}
        ApplicationCodeTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' Follows the same pattern as the ApplicationCode pair: MaxLength 50, Enabled at design,
        ' and the Clients group on both the box and its label.
        BusinessCodeTextBox = New NonMaskedTextBox() With {.Name = "BusinessCodeTextBox", .MaxLength = 50, .Height = 23}
        BusinessCodeTextBox.ControlPermissions.SecurityGroup = "Clients"
        BusinessCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        BusinessCodeTextBox_Label = New Label() With {.Caption = "Business Code:"}
        BusinessCodeTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' IsRequired is set on this control and on no other control in this constructor. The " *"
        ' in the label caption is literal text, so if IsRequired is changed, the caption has to be
        ' edited to match.
        ClientNameTextBox = New NonMaskedTextBox() With {.Name = "ClientNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
        ClientNameTextBox.ControlPermissions.SecurityGroup = "Clients"
        ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ClientNameTextBox_Label = New Label() With {.Caption = "Name: *"}
        ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' Allows 2000 characters and is multi-line, yet its Height is still 23, the same as the
        ' single-line boxes.
        ClientNotesTextBox = New NonMaskedTextBox() With {.Name = "ClientNotesTextBox", .MaxLength = 2000, .IsMultiLine = True, .Height = 23}
        ClientNotesTextBox.ControlPermissions.SecurityGroup = "Clients"
        ClientNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ClientNotesTextBox_Label = New Label() With {.Caption = "Notes:"}
        ClientNotesTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' Allows 8000 characters, four times the notes limit, although it is not multi-line. Its
        ' caption reads "Customer Reference:" while the property keeps its own name.
        ClientReferenceNumberTextBox = New NonMaskedTextBox() With {.Name = "ClientReferenceNumberTextBox", .MaxLength = 8000, .Height = 23}
        ClientReferenceNumberTextBox.ControlPermissions.SecurityGroup = "Clients"
        ClientReferenceNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ClientReferenceNumberTextBox_Label = New Label() With {.Caption = "Customer Reference:"}
        ClientReferenceNumberTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' Region names and all address fields below are ReadOnly at design and have no MaxLength,
        ' unlike the Enabled fields above.
        InvoiceRegionNameTextBox = New NonMaskedTextBox() With {.Name = "InvoiceRegionNameTextBox", .Height = 23}
        InvoiceRegionNameTextBox.ControlPermissions.SecurityGroup = "Clients"
        InvoiceRegionNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ' This caption "Region:" is the same as MainRegionNameTextBox_Label's, so the two labels
        ' can be told apart only by property name.
        InvoiceRegionNameTextBox_Label = New Label() With {.Caption = "Region:"}
        InvoiceRegionNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' The type is written out in full, so the New expression binds to the CloudStreet check
        ' box and not to a CheckBox type from another imported namespace. The property it fills is
        ' declared with the short name CheckBox.
        IsRepeatCustomerCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsRepeatCustomerCheckBox", .Height = 23}
        IsRepeatCustomerCheckBox.ControlPermissions.SecurityGroup = "Clients"
        IsRepeatCustomerCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsRepeatCustomerCheckBox_Label = New Label() With {.Caption = "Repeat Customer?:"}
        IsRepeatCustomerCheckBox_Label.ControlPermissions.SecurityGroup = "Clients"

        MainRegionNameTextBox = New NonMaskedTextBox() With {.Name = "MainRegionNameTextBox", .Height = 23}
        MainRegionNameTextBox.ControlPermissions.SecurityGroup = "Clients"
        MainRegionNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MainRegionNameTextBox_Label = New Label() With {.Caption = "Region:"}
        MainRegionNameTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' MaterialCode, NatureOfBusiness, TelephoneNumber and VATNumber all use the same settings:
        ' MaxLength 50, height 23, Enabled at design, and the Clients group on both box and label.
        MaterialCodeTextBox = New NonMaskedTextBox() With {.Name = "MaterialCodeTextBox", .MaxLength = 50, .Height = 23}
        MaterialCodeTextBox.ControlPermissions.SecurityGroup = "Clients"
        MaterialCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        MaterialCodeTextBox_Label = New Label() With {.Caption = "Material Code:"}
        MaterialCodeTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        NatureOfBusinessTextBox = New NonMaskedTextBox() With {.Name = "NatureOfBusinessTextBox", .MaxLength = 50, .Height = 23}
        NatureOfBusinessTextBox.ControlPermissions.SecurityGroup = "Clients"
        NatureOfBusinessTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        NatureOfBusinessTextBox_Label = New Label() With {.Caption = "Nature of Business:"}
        NatureOfBusinessTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' The box accepts integers from 0 to 2000000000, a range that fits under Integer's maximum
        ' of 2147483647. MaxLength 9 caps input at nine characters, and if only digits are counted
        ' that gives 999999999, so the length limit applies before MaxValue is reached. The "n0"
        ' format adds group separators and no decimals, so 1234567 shows as 1,234,567 under an
        ' English culture.
        NumberOfEmployeesTextBox = New MaskedNumericTextBox(Of Integer)() With {.Name = "NumberOfEmployeesTextBox", .MinValue = 0D, .MaxValue = 2000000000D, .MaxLength = 9, .FormatString = "n0", .Height = 23}
        NumberOfEmployeesTextBox.ControlPermissions.SecurityGroup = "Clients"
        NumberOfEmployeesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        NumberOfEmployeesTextBox_Label = New Label() With {.Caption = "Number of Employees:"}
        NumberOfEmployeesTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' No items or data source are given to this combo box here. Its label reads "Relationship
        ' Contact:" while the Name keeps the UID suffix.
        RelationshipContactUIDComboBox = New ComboBox() With {.Name = "RelationshipContactUIDComboBox", .Height = 23}
        RelationshipContactUIDComboBox.ControlPermissions.SecurityGroup = "Clients"
        RelationshipContactUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        RelationshipContactUIDComboBox_Label = New Label() With {.Caption = "Relationship Contact:"}
        RelationshipContactUIDComboBox_Label.ControlPermissions.SecurityGroup = "Clients"

        TelephoneNumberTextBox = New NonMaskedTextBox() With {.Name = "TelephoneNumberTextBox", .MaxLength = 50, .Height = 23}
        TelephoneNumberTextBox.ControlPermissions.SecurityGroup = "Clients"
        TelephoneNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        TelephoneNumberTextBox_Label = New Label() With {.Caption = "Telephone No:"}
        TelephoneNumberTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        VATNumberTextBox = New NonMaskedTextBox() With {.Name = "VATNumberTextBox", .MaxLength = 50, .Height = 23}
        VATNumberTextBox.ControlPermissions.SecurityGroup = "Clients"
        VATNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        VATNumberTextBox_Label = New Label() With {.Caption = "VAT No:"}
        VATNumberTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' "Invoice Address:" is the only label for the three invoice address lines, since
        ' InvoiceAddress2TextBox and InvoiceAddress3TextBox get no label at all.
        InvoiceAddress1TextBox = New NonMaskedTextBox() With {.Name = "InvoiceAddress1TextBox", .Height = 23}
        InvoiceAddress1TextBox.ControlPermissions.SecurityGroup = "Clients"
        InvoiceAddress1TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        InvoiceAddress1TextBox_Label = New Label() With {.Caption = "Invoice Address:"}
        InvoiceAddress1TextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        InvoiceAddress2TextBox = New NonMaskedTextBox() With {.Name = "InvoiceAddress2TextBox", .Height = 23}
        InvoiceAddress2TextBox.ControlPermissions.SecurityGroup = "Clients"
        InvoiceAddress2TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        InvoiceAddress3TextBox = New NonMaskedTextBox() With {.Name = "InvoiceAddress3TextBox", .Height = 23}
        InvoiceAddress3TextBox.ControlPermissions.SecurityGroup = "Clients"
        InvoiceAddress3TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        ' County, Postcode and Town are ReadOnly with no MaxLength, like the address lines, and
        ' their captions are repeated word for word by the main-address block further down.
        InvoiceCountyTextBox = New NonMaskedTextBox() With {.Name = "InvoiceCountyTextBox", .Height = 23}
        InvoiceCountyTextBox.ControlPermissions.SecurityGroup = "Clients"
        InvoiceCountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        InvoiceCountyTextBox_Label = New Label() With {.Caption = "County:"}
        InvoiceCountyTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        InvoicePostcodeTextBox = New NonMaskedTextBox() With {.Name = "InvoicePostcodeTextBox", .Height = 23}
        InvoicePostcodeTextBox.ControlPermissions.SecurityGroup = "Clients"
        InvoicePostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        InvoicePostcodeTextBox_Label = New Label() With {.Caption = "Postcode:"}
        InvoicePostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        InvoiceTownTextBox = New NonMaskedTextBox() With {.Name = "InvoiceTownTextBox", .Height = 23}
        InvoiceTownTextBox.ControlPermissions.SecurityGroup = "Clients"
        InvoiceTownTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        InvoiceTownTextBox_Label = New Label() With {.Caption = "Town:"}
        InvoiceTownTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        ' "Main Address:" is the only label for the three main address lines. MainAddress2TextBox
        ' and MainAddress3TextBox have no label, as in the invoice block.
        MainAddress1TextBox = New NonMaskedTextBox() With {.Name = "MainAddress1TextBox", .Height = 23}
        MainAddress1TextBox.ControlPermissions.SecurityGroup = "Clients"
        MainAddress1TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MainAddress1TextBox_Label = New Label() With {.Caption = "Main Address:"}
        MainAddress1TextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        MainAddress2TextBox = New NonMaskedTextBox() With {.Name = "MainAddress2TextBox", .Height = 23}
        MainAddress2TextBox.ControlPermissions.SecurityGroup = "Clients"
        MainAddress2TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        MainAddress3TextBox = New NonMaskedTextBox() With {.Name = "MainAddress3TextBox", .Height = 23}
        MainAddress3TextBox.ControlPermissions.SecurityGroup = "Clients"
        MainAddress3TextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

        ' These captions repeat those of the invoice block, so only the property names and the two
        ' Address1 labels tell the Main and Invoice address blocks apart on screen.
        MainCountyTextBox = New NonMaskedTextBox() With {.Name = "MainCountyTextBox", .Height = 23}
        MainCountyTextBox.ControlPermissions.SecurityGroup = "Clients"
        MainCountyTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MainCountyTextBox_Label = New Label() With {.Caption = "County:"}
        MainCountyTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        MainPostcodeTextBox = New NonMaskedTextBox() With {.Name = "MainPostcodeTextBox", .Height = 23}
        MainPostcodeTextBox.ControlPermissions.SecurityGroup = "Clients"
        MainPostcodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MainPostcodeTextBox_Label = New Label() With {.Caption = "Postcode:"}
        MainPostcodeTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

        MainTownTextBox = New NonMaskedTextBox() With {.Name = "MainTownTextBox", .Height = 23}
        MainTownTextBox.ControlPermissions.SecurityGroup = "Clients"
        MainTownTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MainTownTextBox_Label = New Label() With {.Caption = "Town:"}
        MainTownTextBox_Label.ControlPermissions.SecurityGroup = "Clients"

#End Region

#Region "Client Contacts Grid"

        ' Contact Grid Columns
        ContactGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Like COLUMN_ISVALID above, these bookkeeping columns use literal names instead of DAL
        ' field constants. Each is a Hidden Text column with no caption and no security group. The
        ' contact log grid defines the same six columns with identical arguments.
        ContactGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' COLUMN_ERRORBUTTON is the only one of the six with a width (21) and a pin (Left), even
        ' though it is Hidden like the rest.
        ContactGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' Data columns take their names from the MIRELIA.Common.DAL.Silos.Contact.Fields
        ' constants, so a change to those constants also changes the column names here. Every
        ' column from ClientID through TitleID is Hidden, with no caption or width.
        ContactGrid_Columns.ClientID = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.CLIENTID, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.ContactID = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.CONTACTID, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.FaxNo = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.FAXNO, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.FirstName = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.FIRSTNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.HomePhone = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.HOMEPHONE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' IsActive is the only hidden data column typed CheckBox rather than Text, so it has a
        ' type even though users cannot see it.
        ContactGrid_Columns.IsActive = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.ISACTIVE, ColumnType.CheckBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.LastName = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.LASTNAME, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.MobilePhone = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.MOBILEPHONE, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.Notes = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.NOTES, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.SupplierID = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.SUPPLIERID, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.TitleID = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.TITLEID, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Additional Columns
        ContactGrid_Columns.ContactShortName = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.CONTACTSHORTNAME, ColumnType.Text, "Contact Short", Nothing, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, 101, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Separator columns are ReadOnly with width 5 and no caption. This one is pinned Left with
        ' ContactShortName, so it stays next to that column when the unpinned columns scroll.
        ContactGrid_Columns.PostSeparator27145 = New GridColumn("PostSeparator27145", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Left, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Position, Department and Office Phone pass 50 in the same numeric argument where
        ' ContactShortName passes 101 and EmailAddress passes 100. All of these visible text
        ' columns are ReadOnly in the Clients group and leave width as Nothing.
        ContactGrid_Columns.Position = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.POSITION, ColumnType.Text, "Position", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ContactGrid_Columns.Department = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.DEPARTMENT, ColumnType.Text, "Department", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ContactGrid_Columns.OfficePhone = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.OFFICEPHONE, ColumnType.Text, "Office Phone", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ContactGrid_Columns.EmailAddress = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.EMAILADDRESS, ColumnType.Text, "Email Address", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 100, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This separator is not pinned. It sits between the contact detail text columns and the
        ' four contact-type flag columns that follow.
        ContactGrid_Columns.PreSeparator27160 = New GridColumn("PreSeparator27160", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' ControlChars.CrLf splits the header into two lines. The flag columns are Image type, 60
        ' wide and centred. Unlike the ReadOnly text columns above, they are Enabled.
        ContactGrid_Columns.IsInstallationContact = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.ISINSTALLATIONCONTACT, ColumnType.CheckBox, "Installation" & ControlChars.CrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' All four flag columns are ColumnType.CheckBox, 60 wide, centred, and Enabled in the
        ' Clients group. They can therefore be changed in the grid, while the ReadOnly text
        ' columns beside them cannot.
        ContactGrid_Columns.IsInvoiceContact = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.ISINVOICECONTACT, ColumnType.CheckBox, "Invoice" & ControlChars.CrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ContactGrid_Columns.IsSalesContact = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.ISSALESCONTACT, ColumnType.CheckBox, "Sales" & ControlChars.CrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ContactGrid_Columns.IsTechnicalContact = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.ISTECHNICALCONTACT, ColumnType.CheckBox, "Technical" & ControlChars.CrLf & "Contact?", 60, PinnedColumnPosition.None, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This separator and IsKeyContact are both pinned Right, together with the edit button, so
        ' key-contact status stays in view beside the button. It is the only separator pinned
        ' Right.
        ContactGrid_Columns.PreSeparator27162 = New GridColumn("PreSeparator27162", ColumnType.Separator, Nothing, 5, PinnedColumnPosition.Right, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactGrid_Columns.IsKeyContact = New GridColumn(MIRELIA.Common.DAL.Silos.Contact.Fields.ISKEYCONTACT, ColumnType.CheckBox, "Key" & ControlChars.CrLf & "Contact?", 60, PinnedColumnPosition.Right, PermissionType.Enabled, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This button column has the caption ">>", width 29, and is pinned Right. It is the only
        ' contact column that passes True in the first Boolean after the permission argument. Its
        ' group is Contacts, matching Contact_AddContactButton, while the other visible columns
        ' use Clients.
        ContactGrid_Columns.EditContactButton = New GridColumn("CONTACTGRID_EDITCONTACTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Contacts", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The grid gets only the column structure's type and the CONTACTID field name as its key,
        ' and no list of columns. Every shared column property above is assigned before this line,
        ' so any reading of them during construction finds them set. Its Boolean flags differ from
        ' ContactLogGrid's in two places: here the fifth is True and the third is False, while the
        ' log grid has the reverse.
        ContactGrid = New Grid("ContactGrid", GetType(ContactGrid_Columns), MIRELIA.Common.DAL.Silos.Contact.Fields.CONTACTID, PermissionType.Enabled, False, False, False, False, True, False, "Clients", False, Nothing, Nothing, Nothing, False, False)

#End Region

#Region "Client Contact Log Grid"

        ' These repeat the contact grid's bookkeeping columns argument for argument, so the two
        ' grids carry the same hidden validity, change and delete markers.
        ContactLogGrid_Columns.COLUMN_ISVALID = New GridColumn("COLUMN_ISVALID", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Grid Error Columns
        ContactLogGrid_Columns.COLUMN_ERRORFLAG = New GridColumn("COLUMN_ERRORFLAG", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' As in the contact grid, this Hidden error-button column is 21 wide and pinned Left.
        ContactLogGrid_Columns.COLUMN_ERRORBUTTON = New GridColumn("COLUMN_ERRORBUTTON", ColumnType.Text, Nothing, 21, PinnedColumnPosition.Left, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.COLUMN_ERRORTEXT = New GridColumn("COLUMN_ERRORTEXT", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' These hidden key columns take their names from the ContactLog DAL field constants.
        ' CONTACTLOGID is also passed to the grid below as its key field.
        ContactLogGrid_Columns.ClientID = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.CLIENTID, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.ContactID = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.CONTACTID, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ContactLogGrid_Columns.ContactLogID = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGID, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' TrafficLightID is kept as a hidden Text column with no caption, width or group, like the
        ' ID columns above it.
        ContactLogGrid_Columns.TrafficLightID = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.TRAFFICLIGHTID, ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden, False, False, False, False, Nothing, Nothing, Nothing, Nothing, ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Additional Columns
        ContactLogGrid_Columns.AddedDateTime = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.ADDEDDATETIME, ColumnType.Text, "Logged Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "ddd dd MMM yyyy", "ddd dd MMM yyyy", Nothing)

        ' AddedByUserInitials and ActionByUserInitials pass 4 in the numeric argument. The CrLf in
        ' each caption splits it into two-line headers, "Logged" over "By" and "Action" over "By".
        ContactLogGrid_Columns.AddedByUserInitials = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.ADDEDBYUSERINITIALS, ColumnType.Text, "Logged" & ControlChars.CrLf & "By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 4, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Subject passes 50 and ContactName passes 101, the same values the contact grid uses for
        ' Position and ContactShortName.
        ContactLogGrid_Columns.Subject = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.SUBJECT, ColumnType.Text, "Subject", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 50, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ContactLogGrid_Columns.ContactName = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.CONTACTNAME, ColumnType.Text, "Contact", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 101, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Date columns give their format twice, in the last two string arguments, and are centred.
        ' ActionDate uses dd MMM yyyy (a two-digit day, an abbreviated month name and a four-digit
        ' year) at width 90. AddedDateTime above puts the abbreviated weekday ddd in front and is
        ' 140 wide.
        ContactLogGrid_Columns.ActionDate = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.ACTIONDATE, ColumnType.Text, "Action Due", 90, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy", "dd MMM yyyy", Nothing)

        ContactLogGrid_Columns.ActionByUserInitials = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.ACTIONBYUSERINITIALS, ColumnType.Text, "Action" & ControlChars.CrLf & "By", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 4, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' ActionPriorityName passes 15 and ContactLogStatusName passes 9, in the same numeric
        ' argument where other text columns pass values such as 50 or 101.
        ContactLogGrid_Columns.ActionPriorityName = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.ACTIONPRIORITYNAME, ColumnType.Text, "Priority", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 15, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' CompletedDateTime adds HH:mm to the date, a 24-hour clock with minutes. A completion at
        ' half past two in the afternoon therefore shows 14:30 after the date.
        ContactLogGrid_Columns.CompletedDateTime = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.COMPLETEDDATETIME, ColumnType.Text, "Completed Date", 140, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, Nothing, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleCenter, Nothing, Nothing, Nothing, "dd MMM yyyy HH:mm", "dd MMM yyyy HH:mm", Nothing)

        ContactLogGrid_Columns.ContactLogStatusName = New GridColumn(MIRELIA.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGSTATUSNAME, ColumnType.Text, "Status", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly, False, False, False, False, 9, Nothing, Nothing, "Clients", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' This edit-button column is in the "Contact Log" group, like
        ' ContactLog_AddContactLog_ClientButton. Apart from its name and group, it matches the
        ' contact grid's edit-button column: caption ">>", width 29, pinned Right.
        ContactLogGrid_Columns.EditContactLog_ClientButton = New GridColumn("CONTACTLOGGRID_EDITCONTACTLOG_CLIENTBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Enabled, True, False, False, False, Nothing, Nothing, Nothing, "Contact Log", ColumnSummaryType.None, Nothing, False, Nothing, ContentAlignment.MiddleLeft, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' Like ContactGrid, this grid is Enabled in the Clients group and is built only after
        ' every ContactLogGrid_Columns property is set. Its key field is CONTACTLOGID.
        ContactLogGrid = New Grid("ContactLogGrid", GetType(ContactLogGrid_Columns), MIRELIA.Common.DAL.Silos.ContactLog.Fields.CONTACTLOGID, PermissionType.Enabled, False, False, True, False, False, False, "Clients", False, Nothing, Nothing, Nothing, False, False)

#End Region

        ' Assemble all of the elements for the Tab Strip (Unique for each screen).
        Tabs = New CloudStreet.WinForms.Layout.Tabs.TabStrip(New List(Of Tab)({MainTab, ContactTab, ContactLogTab}), "Main")
        ' The TabStrip above is given the three tabs in Main, Contact, Contact Log order, and the
        ' string "Main" matches MainTab's Name. Key handling is applied only once the strip holds
        ' all three tabs, and it uses the _cfg assigned at the top of the constructor.
        Tabs.UseCustomKeyHandlers(_cfg)

#End Region

    End Sub

#Region "Interface Fields"

#Region "HeaderPanel"

    ''' <summary>
    ''' The two header labels that carry Implements clauses for IFields. The sub-title label gets no
    ''' Caption in the constructor.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' This property has no Implements clause, unlike the two labels above it. Its caption is built
    ''' once in the constructor from WFSV.CurrentUser, so a later change to the user's display name
    ''' or role does not show here.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label

#End Region

#Region "Tab Strip"

    ''' <summary>
    ''' Initialised to 967 before the constructor body runs. It is nullable, so it can also hold
    ''' Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 967

    ' Tabs - Component and Definitions
    Public Property Tabs As TabStrip

    ' Tab Strip - Tab - Main
    Public Property MainTab As Tab
    ''' <summary>
    ''' The first of the screen's own buttons and field controls below.
    ''' </summary>
    Public Property MainCancelButton As Button
    ''' <summary>
    ''' Both Save buttons get the Clients group, and neither Cancel button gets a group.
    ''' </summary>
    Public Property MainSaveButton As Button

    ' Tab Strip - Tab - Contacts
    Public Property ContactTab As Tab
    ''' <summary>
    ''' Holds the same kind of Cancel button as MainCancelButton, including the same Name
    ''' "CancelButton".
    ''' </summary>
    Public Property ContactCancelButton As Button
    Public Property ContactSaveButton As Button

    ' Tab Strip - Tab - Contact Log 
    Public Property ContactLogTab As Tab

#End Region

#Region "Standard Command Buttons"

    ''' <summary>
    ''' DeleteButton, then AddClientButton below.
    ''' </summary>
    Public Property DeleteButton As Button
    ''' <summary>
    ''' Both standard command buttons are data actions in the Clients group with height 29.
    ''' </summary>
    Public Property AddClientButton As Button

#End Region

#Region "Command Buttons and Non-Edit Related Controls"

    ''' <summary>
    ''' ClientID and the two address IDs start as Nothing, and no code in this class assigns them
    ''' after that. Nothing stays distinct from every integer value, 0 included.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property InvoiceAddressID As Integer? = Nothing
    Public Property MainAddressID As Integer? = Nothing
    ''' <summary>
    ''' Both address-edit buttons are in the Contacts group, while the read-only address boxes they
    ''' sit beside are in Clients.
    ''' </summary>
    Public Property Main_EditMainAddressButton As Button
    Public Property Main_EditInvoiceAddressButton As Button
    Public Property Contact_AddContactButton As Button
    Public Property ContactLog_AddContactLog_ClientButton As Button
    ''' <summary>
    ''' The filter combo box and its label.
    ''' </summary>
    Public Property ContactLog_ContactIDFilterComboBox As ComboBox
    Public Property ContactLog_ContactIDFilterComboBox_Label As Label

#End Region

#Region "Client Fields - Main Tab"

    ''' <summary>
    ''' The field controls and their labels.
    ''' </summary>
    Public Property ApplicationCodeTextBox_Label As Label
    ''' <summary>
    ''' Each label property is declared before its control here, while the constructor creates the
    ''' control first and then its label.
    ''' </summary>
    Public Property ApplicationCodeTextBox As NonMaskedTextBox
    Public Property BusinessCodeTextBox_Label As Label
    Public Property BusinessCodeTextBox As NonMaskedTextBox
    Public Property ClientNameTextBox_Label As Label
    Public Property ClientNameTextBox As NonMaskedTextBox
    Public Property ClientNotesTextBox_Label As Label
    Public Property ClientNotesTextBox As NonMaskedTextBox
    Public Property ClientReferenceNumberTextBox_Label As Label
    Public Property ClientReferenceNumberTextBox As NonMaskedTextBox
    Public Property InvoiceRegionNameTextBox_Label As Label
    Public Property InvoiceRegionNameTextBox As NonMaskedTextBox
    Public Property IsRepeatCustomerCheckBox_Label As Label
    ''' <summary>
    ''' Declared with the short name CheckBox, while the constructor creates the value through the
    ''' fully qualified CloudStreet CheckBoxes type.
    ''' </summary>
    Public Property IsRepeatCustomerCheckBox As CheckBox
    Public Property MainRegionNameTextBox_Label As Label
    Public Property MainRegionNameTextBox As NonMaskedTextBox
    Public Property MaterialCodeTextBox_Label As Label
    Public Property MaterialCodeTextBox As NonMaskedTextBox
    Public Property NatureOfBusinessTextBox_Label As Label
    Public Property NatureOfBusinessTextBox As NonMaskedTextBox
    Public Property NumberOfEmployeesTextBox_Label As Label
    ''' <summary>
    ''' The Integer type argument matches the 0 to 2000000000 range set in the constructor.
    ''' </summary>
    Public Property NumberOfEmployeesTextBox As MaskedNumericTextBox(Of Integer)
    Public Property RelationshipContactUIDComboBox_Label As Label
    Public Property RelationshipContactUIDComboBox As ComboBox
    Public Property TelephoneNumberTextBox_Label As Label
    Public Property TelephoneNumberTextBox As NonMaskedTextBox
    Public Property VATNumberTextBox_Label As Label
    Public Property VATNumberTextBox As NonMaskedTextBox

    Public Property InvoiceAddress1TextBox_Label As Label
    Public Property InvoiceAddress1TextBox As NonMaskedTextBox
    Public Property InvoiceAddress2TextBox As NonMaskedTextBox
    Public Property InvoiceAddress3TextBox As NonMaskedTextBox
    Public Property InvoiceCountyTextBox_Label As Label
    Public Property InvoiceCountyTextBox As NonMaskedTextBox
    Public Property InvoicePostcodeTextBox_Label As Label
    Public Property InvoicePostcodeTextBox As NonMaskedTextBox
    Public Property InvoiceTownTextBox_Label As Label
    Public Property InvoiceTownTextBox As NonMaskedTextBox
    Public Property MainAddress1TextBox_Label As Label
    Public Property MainAddress1TextBox As NonMaskedTextBox
    Public Property MainAddress2TextBox As NonMaskedTextBox
    Public Property MainAddress3TextBox As NonMaskedTextBox
    Public Property MainCountyTextBox_Label As Label
    Public Property MainCountyTextBox As NonMaskedTextBox
    Public Property MainPostcodeTextBox_Label As Label
    Public Property MainPostcodeTextBox As NonMaskedTextBox
    Public Property MainTownTextBox_Label As Label
    Public Property MainTownTextBox As NonMaskedTextBox

#End Region

#Region "Client Contact Grid"

    ''' <summary>
    ''' Assigned in the constructor only after all of its shared column properties are set.
    ''' </summary>
    Public Property ContactGrid As Grid
    ''' <summary>
    ''' This Friend structure is used only for its type and its shared properties.
    ''' GetType(ContactGrid_Columns) is passed to the grid, and the constructor fills the shared
    ''' GridColumn properties. Because they are Shared, creating another Fields instance replaces
    ''' the column objects for every instance.
    ''' </summary>
    Friend Structure ContactGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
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

        ' Required Additional columns
        Public Shared Property ContactShortName As GridColumn

        ' Additional Columns
        Public Shared Property PostSeparator27145 As GridColumn
        ''' <summary>
        ''' The declaration order here matches the order in which the constructor assigns these
        ''' columns.
        ''' </summary>
        Public Shared Property Position As GridColumn
        Public Shared Property Department As GridColumn
        Public Shared Property OfficePhone As GridColumn
        Public Shared Property EmailAddress As GridColumn
        Public Shared Property PreSeparator27160 As GridColumn
        Public Shared Property IsInstallationContact As GridColumn
        Public Shared Property IsInvoiceContact As GridColumn
        Public Shared Property IsSalesContact As GridColumn
        Public Shared Property IsTechnicalContact As GridColumn
        Public Shared Property PreSeparator27162 As GridColumn
        ''' <summary>
        ''' The Right-pinned separator, the key-contact flag and the edit button are the last three
        ''' columns, both here and in the constructor.
        ''' </summary>
        Public Shared Property IsKeyContact As GridColumn
        Public Shared Property EditContactButton As GridColumn

    End Structure


#End Region

#Region "Client Contact Log Grid"

    ''' <summary>
    ''' Assigned last in the contact log region, after every ContactLogGrid_Columns property is set.
    ''' </summary>
    Public Property ContactLogGrid As Grid
    ''' <summary>
    ''' Used in the same way as ContactGrid_Columns: its type goes to the log grid and its shared
    ''' properties hold the column objects. A new Fields instance replaces those objects for every
    ''' instance.
    ''' </summary>
    Friend Structure ContactLogGrid_Columns
        Public Shared Property COLUMN_ISVALID As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_ERRORFLAG As GridColumn
        Public Shared Property COLUMN_ERRORBUTTON As GridColumn
        Public Shared Property COLUMN_ERRORTEXT As GridColumn
        Public Shared Property ClientID As GridColumn
        Public Shared Property ContactID As GridColumn
        Public Shared Property ContactLogID As GridColumn
        Public Shared Property TrafficLightID As GridColumn
        ''' <summary>
        ''' The properties from AddedDateTime through ContactLogStatusName are the visible, ReadOnly
        ''' columns, declared in the same order the constructor assigns them.
        ''' </summary>
        Public Shared Property AddedDateTime As GridColumn
        Public Shared Property AddedByUserInitials As GridColumn
        Public Shared Property Subject As GridColumn
        Public Shared Property ContactName As GridColumn
        Public Shared Property ActionDate As GridColumn
        Public Shared Property ActionByUserInitials As GridColumn
        Public Shared Property ActionPriorityName As GridColumn
        Public Shared Property CompletedDateTime As GridColumn
        Public Shared Property ContactLogStatusName As GridColumn

        ' Additional Columns
        Public Shared Property EditContactLog_ClientButton As GridColumn

    End Structure

#End Region

#End Region

End Class
End Namespace
