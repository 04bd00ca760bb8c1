Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers

Namespace DBUser.Editor
''' <summary>
''' Holds the controls and record state of the user editor. Every input and its label name the
''' "Admin" security group, and each input also sets ReadOnly as its design permission type, so a
''' new field should copy both settings.
''' </summary>
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration.Configuration


    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Fixed at 396 for this screen and exposed through IFields; it is not derived here.
    ''' </summary>
    Public Property AppScreenID As Global.System.Int32? = 396 Implements IFields.AppScreenID


    Public Property MainSaveButton As Button Implements IFields.MainSaveButton
    Public Property MainCancelButton As Button Implements IFields.MainCancelButton
    Public Property MainDeleteButton As Button Implements IFields.MainDeleteButton
    ''' <summary>
    ''' These nullable IDs and flags start as Nothing, which keeps "not set" apart from zero or
    ''' False until values are assigned.
    ''' </summary>
    Public Property DBUserID As Global.System.Int32? = Nothing Implements IFields.DBUserID
    Public Property HasTwoFactor As Boolean? = Nothing Implements IFields.HasTwoFactor
    Public Property IsSingleSignOn As Boolean? = Nothing Implements IFields.IsSingleSignOn
    Public Property PrevDBUserID As Global.System.Int32? = Nothing Implements IFields.PrevDBUserID
    Public Property PrevEmailAddress As String = Nothing Implements IFields.PrevEmailAddress
    Public Property IsWebUser As Boolean? = Nothing Implements IFields.IsWebUser
    Public Property DisplayNameTextBox_Label As Label Implements IFields.DisplayNameTextBox_Label
    Public Property DisplayNameTextBox As NonMaskedTextBox Implements IFields.DisplayNameTextBox
    Public Property EmailAddressTextBox_Label As Label Implements IFields.EmailAddressTextBox_Label
    Public Property EmailAddressTextBox As NonMaskedTextBox Implements IFields.EmailAddressTextBox
    Public Property IsActiveCheckBox_Label As Label Implements IFields.IsActiveCheckBox_Label
    Public Property IsActiveCheckBox As CheckBox Implements IFields.IsActiveCheckBox
    Public Property IsEngineerCheckBox_Label As Label Implements IFields.IsEngineerCheckBox_Label
    Public Property IsEngineerCheckBox As CheckBox Implements IFields.IsEngineerCheckBox
    Public Property IsRelationshipContactCheckBox_Label As Label Implements IFields.IsRelationshipContactCheckBox_Label
    Public Property IsRelationshipContactCheckBox As CheckBox Implements IFields.IsRelationshipContactCheckBox
    Public Property OfficePhoneTextBox_Label As Label Implements IFields.OfficePhoneTextBox_Label
    Public Property OfficePhoneTextBox As NonMaskedTextBox Implements IFields.OfficePhoneTextBox
    Public Property RegionIDComboBox_Label As Label Implements IFields.RegionIDComboBox_Label
    Public Property RegionIDComboBox As ComboBox Implements IFields.RegionIDComboBox
    Public Property UserInitialsTextBox_Label As Label Implements IFields.UserInitialsTextBox_Label
    Public Property UserInitialsTextBox As NonMaskedTextBox Implements IFields.UserInitialsTextBox
    Public Property UserNameTextBox_Label As Label Implements IFields.UserNameTextBox_Label
    Public Property UserNameTextBox As NonMaskedTextBox Implements IFields.UserNameTextBox
    Public Property UserRoleIDComboBox_Label As Label Implements IFields.UserRoleIDComboBox_Label
    Public Property UserRoleIDComboBox As ComboBox Implements IFields.UserRoleIDComboBox


    Public Sub New(ByVal configuration As Configuration.Configuration)
        _cfg = configuration


        ' The title is 14 point white with a fixed caption; the subtitle below is 12 point yellow
        ' with no caption, so it stays blank until it is given text.
        HeaderPanelTitleLabel = New Label() _
        With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "User"
        }

        HeaderPanelSubTitleLabel = New Label() _
        With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }


        ' Close is the only button with no security group and no IsDataAction, and the only one
        ' given a Name.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Save and Delete are the buttons marked as data actions, and both are limited to the
        ' Admin group.
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Admin"
        MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Admin"

        ' Every caption ending in " *" belongs to a control with IsRequired = True. Keep the two
        ' in step when a field becomes required or optional. Display name is capped at 30
        ' characters.
        DisplayNameTextBox = New NonMaskedTextBox() With {.Name = "DisplayNameTextBox", .IsRequired = True, .MaxLength = 30, .Height = 23}
        DisplayNameTextBox.ControlPermissions.SecurityGroup = "Admin"
        DisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        DisplayNameTextBox_Label = New Label() With {.Caption = "Display Name: *"}
        ' Labels carry the Admin group but no design permission type, unlike the inputs they
        ' describe.
        DisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Email address is capped at 100 characters.
        EmailAddressTextBox = New NonMaskedTextBox() With {.Name = "EmailAddressTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
        EmailAddressTextBox.ControlPermissions.SecurityGroup = "Admin"
        EmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        EmailAddressTextBox_Label = New Label() With {.Caption = "Email Address: *"}
        EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        IsActiveCheckBox = New CheckBox() With {.Name = "IsActiveCheckBox", .Height = 23}
        IsActiveCheckBox.ControlPermissions.SecurityGroup = "Admin"
        IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        IsActiveCheckBox_Label = New Label() With {.Caption = "Active?:"}
        IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"

        IsEngineerCheckBox = New CheckBox() With {.Name = "IsEngineerCheckBox", .Height = 23}
        IsEngineerCheckBox.ControlPermissions.SecurityGroup = "Admin"
        IsEngineerCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        IsEngineerCheckBox_Label = New Label() With {.Caption = "Engineer?:"}
        IsEngineerCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"

        IsRelationshipContactCheckBox = New CheckBox() With {.Name = "IsRelationshipContactCheckBox", .Height = 23}
        IsRelationshipContactCheckBox.ControlPermissions.SecurityGroup = "Admin"
        IsRelationshipContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        IsRelationshipContactCheckBox_Label = New Label() With {.Caption = "Relationship Contact?:"}
        IsRelationshipContactCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Office phone has neither IsRequired nor an asterisk, and it allows up to 50 characters.
        OfficePhoneTextBox = New NonMaskedTextBox() With {.Name = "OfficePhoneTextBox", .MaxLength = 50, .Height = 23}
        OfficePhoneTextBox.ControlPermissions.SecurityGroup = "Admin"
        OfficePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        OfficePhoneTextBox_Label = New Label() With {.Caption = "Office Phone:"}
        OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Region is optional, unlike the user role combo box further down.
        RegionIDComboBox = New ComboBox() With {.Name = "RegionIDComboBox", .Height = 23}
        RegionIDComboBox.ControlPermissions.SecurityGroup = "Admin"
        RegionIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        RegionIDComboBox_Label = New Label() With {.Caption = "Region:"}
        RegionIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Initials allow at most 4 characters.
        UserInitialsTextBox = New NonMaskedTextBox() With {.Name = "UserInitialsTextBox", .IsRequired = True, .MaxLength = 4, .Height = 23}
        UserInitialsTextBox.ControlPermissions.SecurityGroup = "Admin"
        UserInitialsTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        UserInitialsTextBox_Label = New Label() With {.Caption = "Initials: *"}
        UserInitialsTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Username allows at most 25 characters.
        UserNameTextBox = New NonMaskedTextBox() With {.Name = "UserNameTextBox", .IsRequired = True, .MaxLength = 25, .Height = 23}
        UserNameTextBox.ControlPermissions.SecurityGroup = "Admin"
        UserNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        UserNameTextBox_Label = New Label() With {.Caption = "Username: *"}
        UserNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' User role is the only required combo box.
        UserRoleIDComboBox = New ComboBox() With {.Name = "UserRoleIDComboBox", .IsRequired = True, .Height = 23}
        UserRoleIDComboBox.ControlPermissions.SecurityGroup = "Admin"
        UserRoleIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        UserRoleIDComboBox_Label = New Label() With {.Caption = "User Role: *"}
        UserRoleIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"

    End Sub

End Class
End Namespace
