Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace Contact.Editor
''' <summary>
''' Holds the controls of the contact editor, built once in the constructor: the contact's
''' title, names, phones, e-mail and notes, its flags, and the Save, Close and Delete buttons.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' The configuration passed to the constructor, held for the lifetime of the object.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The title and sub-title labels satisfy IFields; HeaderPanelUserInfoLabel is outside the
    ''' interface and is not created in the constructor, so it stays Nothing until something else
    ''' sets it.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label

    ''' <summary>
    ''' Created in the constructor; Controller attaches their Click handlers, so a Fields instance
    ''' must be built before the Controller that uses it.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

    ''' <summary>
    ''' The contact being edited, and the client or supplier it belongs to.
    ''' </summary>
    Public Property ContactID As Integer? = Nothing
    ''' <summary>
    ''' On first load these come from the spawn parameters; for an existing contact they are then
    ''' replaced with the loaded row's CLIENTID and SUPPLIERID, and Main_Save sends both unchanged.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property SupplierID As Integer? = Nothing

    ''' <summary>
    ''' Each data control has a partner label named after it with a _Label suffix; the label carries
    ''' the caption and the same security group, but no design permission type.
    ''' </summary>
    Public Property TitleIDComboBox_Label As Label
    Public Property TitleIDComboBox As ComboBox

    Public Property FirstNameTextBox_Label As Label
    ''' <summary>
    ''' The text boxes are read and written through Value; Main_Save passes each Value straight to
    ''' the data layer.
    ''' </summary>
    Public Property FirstNameTextBox As NonMaskedTextBox

    Public Property LastNameTextBox_Label As Label
    Public Property LastNameTextBox As NonMaskedTextBox

    Public Property PositionTextBox_Label As Label
    Public Property PositionTextBox As NonMaskedTextBox

    Public Property DepartmentTextBox_Label As Label
    Public Property DepartmentTextBox As NonMaskedTextBox

    Public Property OfficePhoneTextBox_Label As Label
    Public Property OfficePhoneTextBox As NonMaskedTextBox

    Public Property MobilePhoneTextBox_Label As Label
    Public Property MobilePhoneTextBox As NonMaskedTextBox

    Public Property HomePhoneTextBox_Label As Label
    Public Property HomePhoneTextBox As NonMaskedTextBox

    Public Property FaxNoTextBox_Label As Label
    Public Property FaxNoTextBox As NonMaskedTextBox

    Public Property EmailAddressTextBox_Label As Label
    Public Property EmailAddressTextBox As NonMaskedTextBox

    Public Property NotesTextBox_Label As Label
    Public Property NotesTextBox As NonMaskedTextBox

    Public Property IsActiveCheckBox_Label As Label
    ''' <summary>
    ''' The check boxes expose a nullable IsChecked, which RefreshControls sets from Boolean columns
    ''' and Main_Save reads with GetValueOrDefault.
    ''' </summary>
    Public Property IsActiveCheckBox As CheckBox

    Public Property IsInstallationContactCheckBox_Label As Label
    Public Property IsInstallationContactCheckBox As CheckBox

    Public Property IsInvoiceContactCheckBox_Label As Label
    Public Property IsInvoiceContactCheckBox As CheckBox

    Public Property IsKeyContactCheckBox_Label As Label
    Public Property IsKeyContactCheckBox As CheckBox

    Public Property IsSalesContactCheckBox_Label As Label
    Public Property IsSalesContactCheckBox As CheckBox

    Public Property IsTechnicalContactCheckBox_Label As Label
    Public Property IsTechnicalContactCheckBox As CheckBox

    ''' <summary>
    ''' Every control is created here, once, with fixed sizes, captions and permissions; nothing is
    ''' loaded, because RefreshControls in the DataBinder fills the values later.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The header title has a fixed caption in 14-point white type; the sub-title uses 12-point
        ' yellow type and gets no caption here.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Contact"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

        ' Close is named CancelButton, matching the MainCancelButton handler wiring, and, unlike
        ' Save and Delete, it sets no IsDataAction flag and no security group.
        MainCancelButton = New Button With {.Name = "CancelButton", .Height = 29, .DefaultTabStop = False, .Caption = "&Close"}

        ' Save and Delete are data actions in the "Contacts" group, as the client screen's Add
        ' Contact button is.
        MainSaveButton = New Button With {.IsDataAction = True, .Height = 29, .DefaultTabStop = False, .Caption = "&Save"}
        MainSaveButton.ControlPermissions.SecurityGroup = "Contacts"

        ' Delete is configured like Save: a 29-pixel data action that is skipped by default
        ' tabbing and belongs to the "Contacts" group.
        MainDeleteButton = New Button With {.IsDataAction = True, .Height = 29, .DefaultTabStop = False, .Caption = "&Delete"}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Contacts"

        ' Each input control sets the "Contacts" group together with PermissionType.Enabled as its
        ' design permission type; the pattern repeats for every field below.
        TitleIDComboBox = New ComboBox With {.Name = "TitleIDComboBox", .Height = 23}
        TitleIDComboBox.ControlPermissions.SecurityGroup = "Contacts"
        TitleIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        TitleIDComboBox_Label = New Label With {.Caption = "Title:"}
        TitleIDComboBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        ' MaxLength sets the typing limits: 50 for names, phones and fax, 100 for position and
        ' department, 255 for e-mail and 4000 for notes.
        FirstNameTextBox = New NonMaskedTextBox With {.Name = "FirstNameTextBox", .Height = 23, .MaxLength = 50}
        FirstNameTextBox.ControlPermissions.SecurityGroup = "Contacts"
        FirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        FirstNameTextBox_Label = New Label With {.Caption = "First Name:"}
        FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        LastNameTextBox = New NonMaskedTextBox With {.Name = "LastNameTextBox", .Height = 23, .MaxLength = 50}
        LastNameTextBox.ControlPermissions.SecurityGroup = "Contacts"
        LastNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        LastNameTextBox_Label = New Label With {.Caption = "Last Name:"}
        LastNameTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        PositionTextBox = New NonMaskedTextBox With {.Name = "PositionTextBox", .Height = 23, .MaxLength = 100}
        PositionTextBox.ControlPermissions.SecurityGroup = "Contacts"
        PositionTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        PositionTextBox_Label = New Label With {.Caption = "Position:"}
        PositionTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        DepartmentTextBox = New NonMaskedTextBox With {.Name = "DepartmentTextBox", .Height = 23, .MaxLength = 100}
        DepartmentTextBox.ControlPermissions.SecurityGroup = "Contacts"
        DepartmentTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        DepartmentTextBox_Label = New Label With {.Caption = "Department:"}
        DepartmentTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        OfficePhoneTextBox = New NonMaskedTextBox With {.Name = "OfficePhoneTextBox", .Height = 23, .MaxLength = 50}
        OfficePhoneTextBox.ControlPermissions.SecurityGroup = "Contacts"
        OfficePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        OfficePhoneTextBox_Label = New Label With {.Caption = "Office Phone:"}
        OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        MobilePhoneTextBox = New NonMaskedTextBox With {.Name = "MobilePhoneTextBox", .Height = 23, .MaxLength = 50}
        MobilePhoneTextBox.ControlPermissions.SecurityGroup = "Contacts"
        MobilePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        MobilePhoneTextBox_Label = New Label With {.Caption = "Mobile Phone:"}
        MobilePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        HomePhoneTextBox = New NonMaskedTextBox With {.Name = "HomePhoneTextBox", .Height = 23, .MaxLength = 50}
        HomePhoneTextBox.ControlPermissions.SecurityGroup = "Contacts"
        HomePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        HomePhoneTextBox_Label = New Label With {.Caption = "Home Phone:"}
        HomePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        FaxNoTextBox = New NonMaskedTextBox With {.Name = "FaxNoTextBox", .Height = 23, .MaxLength = 50}
        FaxNoTextBox.ControlPermissions.SecurityGroup = "Contacts"
        FaxNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        FaxNoTextBox_Label = New Label With {.Caption = "Fax No:"}
        FaxNoTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        EmailAddressTextBox = New NonMaskedTextBox With {.Name = "EmailAddressTextBox", .Height = 23, .MaxLength = 255}
        EmailAddressTextBox.ControlPermissions.SecurityGroup = "Contacts"
        EmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        EmailAddressTextBox_Label = New Label With {.Caption = "Email Address:"}
        EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        ' Notes is the only multi-line box, yet it keeps the same 23-pixel height as the
        ' single-line boxes.
        NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .Height = 23, .MaxLength = 4000, .IsMultiLine = True}
        NotesTextBox.ControlPermissions.SecurityGroup = "Contacts"
        NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        NotesTextBox_Label = New Label With {.Caption = "Notes:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        ' Each flag check box is 23 pixels high with its Name matching its property; the captions
        ' on the partner labels end in "?:".
        IsActiveCheckBox = New CheckBox With {.Name = "IsActiveCheckBox", .Height = 23}
        IsActiveCheckBox.ControlPermissions.SecurityGroup = "Contacts"
        IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsActiveCheckBox_Label = New Label With {.Caption = "Active?:"}
        IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        IsInstallationContactCheckBox = New CheckBox With {.Name = "IsInstallationContactCheckBox", .Height = 23}
        IsInstallationContactCheckBox.ControlPermissions.SecurityGroup = "Contacts"
        IsInstallationContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsInstallationContactCheckBox_Label = New Label With {.Caption = "Installation Contact?:"}
        IsInstallationContactCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        IsInvoiceContactCheckBox = New CheckBox With {.Name = "IsInvoiceContactCheckBox", .Height = 23}
        IsInvoiceContactCheckBox.ControlPermissions.SecurityGroup = "Contacts"
        IsInvoiceContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsInvoiceContactCheckBox_Label = New Label With {.Caption = "Invoice Contact?:"}
        IsInvoiceContactCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        IsKeyContactCheckBox = New CheckBox With {.Name = "IsKeyContactCheckBox", .Height = 23}
        IsKeyContactCheckBox.ControlPermissions.SecurityGroup = "Contacts"
        IsKeyContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsKeyContactCheckBox_Label = New Label With {.Caption = "Key Contact?:"}
        IsKeyContactCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        IsSalesContactCheckBox = New CheckBox With {.Name = "IsSalesContactCheckBox", .Height = 23}
        IsSalesContactCheckBox.ControlPermissions.SecurityGroup = "Contacts"
        IsSalesContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsSalesContactCheckBox_Label = New Label With {.Caption = "Sales Contact?:"}
        IsSalesContactCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

        IsTechnicalContactCheckBox = New CheckBox With {.Name = "IsTechnicalContactCheckBox", .Height = 23}
        IsTechnicalContactCheckBox.ControlPermissions.SecurityGroup = "Contacts"
        IsTechnicalContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsTechnicalContactCheckBox_Label = New Label With {.Caption = "Technical Contact?:"}
        IsTechnicalContactCheckBox_Label.ControlPermissions.SecurityGroup = "Contacts"

    End Sub
End Class
End Namespace
