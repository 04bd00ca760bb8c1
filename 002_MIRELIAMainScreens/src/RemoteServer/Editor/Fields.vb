Imports CloudStreet.WinForms.Interfaces

Namespace RemoteServer.Editor
''' <summary>
''' Holds the controls of the remote server editor: the server's type, address and port, the account the program signs in with, its folders and, for e-mail, the sender's name and signature.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' The configuration handed to the constructor, stored once and read-only afterwards; the
    ''' constructor itself reads nothing from it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Implements IFields; View places this label in the first 32-high row of the coloured header.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' Implements IFields; View places it in the header's second 32-high row, and the constructor
    ''' gives it a font and colour but no caption.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never creates this label and View never places it, so it stays Nothing until
    ''' something else assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' A nullable value that every new instance starts at 1043.
    ''' </summary>
    Public Property [AppScreenID] As Integer? = 1043

    ''' <summary>
    ''' View puts this button in the last cell of the button row, to the right of Cancel.
    ''' </summary>
    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Starts as Nothing; no control backs it, so it holds a value beside the controls rather than
    ''' an input.
    ''' </summary>
    Public Property RemoteServerID As Integer? = Nothing

    Public Property ServerTypeIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ServerTypeIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    Public Property AdminNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property AdminNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ServerNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ServerNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property PortTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Typed as Integer, so the port is held as a number rather than as free text.
    ''' </summary>
    Public Property PortTextBox As CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)

    Public Property IsSecureCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsSecureCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property UserNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property UserNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property LoginPasswordTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property LoginPasswordTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property RootFolderTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property RootFolderTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property UNCFolderTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property UNCFolderTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property DisplayNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DisplayNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property EmailSignatureTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property EmailSignatureTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Each input control gets a Name, a Height of 23, SecurityGroup "System" and
    ''' DesignPermissionType Enabled. Each label gets only the SecurityGroup. The 23 matches View,
    ''' whose 29-high rows keep 6 for bottom padding, so a height change here should go with the row
    ''' heights there.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Font size 14, and white text on the header colour View takes from MAINFORMSV.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Remote Server"}

        ' A smaller size-12 yellow subtitle; the constructor gives it no caption.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow}

        ' The only button given a Name; like Save it is 29 high and set DefaultTabStop False.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Close"}

        ' The only button set IsDataAction True. It gets no Name.
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Save"}
        ' Save gets a security group but, unlike the input controls, no DesignPermissionType.
        MainSaveButton.ControlPermissions.SecurityGroup = "System"

        ' A required combo box and the first row of the form in View.
        ServerTypeIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ServerTypeIDComboBox",
            .IsRequired = True,
            .Height = 23}
        ServerTypeIDComboBox.ControlPermissions.SecurityGroup = "System"
        ServerTypeIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        ServerTypeIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Server Type: *"}
        ServerTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "System"

        ' Required, and capped at 100 characters.
        AdminNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "AdminNameTextBox",
            .IsRequired = True,
            .Height = 23,
            .MaxLength = 100}
        AdminNameTextBox.ControlPermissions.SecurityGroup = "System"
        AdminNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        AdminNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Admin Name: *"}
        AdminNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' Required, and capped at 255 characters.
        ServerNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ServerNameTextBox",
            .IsRequired = True,
            .Height = 23,
            .MaxLength = 255}
        ServerNameTextBox.ControlPermissions.SecurityGroup = "System"
        ServerNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        ServerNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Server Name: *"}
        ServerNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' Unlike the text boxes, the port box sets neither MaxLength nor IsRequired here, although
        ' its label caption carries an asterisk.
        PortTextBox = New CloudStreet.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {
            .Name = "PortTextBox",
            .Height = 23}
        PortTextBox.ControlPermissions.SecurityGroup = "System"
        PortTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        PortTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Port: *"}
        PortTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' A check box that is not set IsRequired, so it can be left unticked.
        IsSecureCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {
            .Name = "IsSecureCheckBox",
            .Height = 23}
        IsSecureCheckBox.ControlPermissions.SecurityGroup = "System"
        IsSecureCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        IsSecureCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Secure?:"}
        IsSecureCheckBox_Label.ControlPermissions.SecurityGroup = "System"

        ' Required, and capped at 255 characters like the server name.
        UserNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "UserNameTextBox",
            .IsRequired = True,
            .Height = 23,
            .MaxLength = 255}
        UserNameTextBox.ControlPermissions.SecurityGroup = "System"
        UserNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        UserNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "User Name: *"}
        UserNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' IsPassword is set on this box alone. It is not required, so the password may be left
        ' empty.
        LoginPasswordTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "LoginPasswordTextBox",
            .Height = 23,
            .MaxLength = 255,
            .IsPassword = True}
        LoginPasswordTextBox.ControlPermissions.SecurityGroup = "System"
        LoginPasswordTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        LoginPasswordTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Password:"}
        LoginPasswordTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' The root folder and the UNC folder below share a limit of 500 characters, the longest of
        ' the single-line boxes.
        RootFolderTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "RootFolderTextBox",
            .Height = 23,
            .MaxLength = 500}
        RootFolderTextBox.ControlPermissions.SecurityGroup = "System"
        RootFolderTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        RootFolderTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Root Folder:"}
        RootFolderTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' Same settings as the root folder: optional and capped at 500.
        UNCFolderTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "UNCFolderTextBox",
            .Height = 23,
            .MaxLength = 500}
        UNCFolderTextBox.ControlPermissions.SecurityGroup = "System"
        UNCFolderTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        UNCFolderTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "UNC Folder:"}
        UNCFolderTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' Optional, and capped at 100 characters like the admin name.
        DisplayNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "DisplayNameTextBox",
            .Height = 23,
            .MaxLength = 100}
        DisplayNameTextBox.ControlPermissions.SecurityGroup = "System"
        DisplayNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        DisplayNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Display Name:"}
        DisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' The only multi-line box, capped at 4000 characters. Its Height is 23 here, but View
        ' gives its row 87, so the layout decides the height it shows.
        EmailSignatureTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "EmailSignatureTextBox",
            .Height = 23,
            .MaxLength = 4000,
            .IsMultiLine = True}
        EmailSignatureTextBox.ControlPermissions.SecurityGroup = "System"
        EmailSignatureTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        EmailSignatureTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Email Signature:"}
        EmailSignatureTextBox_Label.ControlPermissions.SecurityGroup = "System"

    End Sub
End Class
End Namespace
