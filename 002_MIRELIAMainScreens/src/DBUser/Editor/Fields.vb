' Builds the user editor's controls and carries the record state of the user being edited. The
' constructor works in a fixed order: header labels first, then the three action buttons, then one
' input and one caption label for each editable column. Each input gets a Name, and text inputs
' get a MaxLength limit. Required inputs set IsRequired, and their captions end in an asterisk to
' match. The record state properties are nullable, start as Nothing, and the constructor does not
' touch them.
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
''' "Admin" security group, and each input also sets Enabled as its design permission type, so a
''' new field should copy both settings.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Set once by the constructor from its argument and never reassigned, since it is ReadOnly.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Unlike the two labels above, this one is not part of IFields and the constructor does not
    ''' create it, so it stays Nothing until something assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label

    ''' <summary>
    ''' Fixed at 396 for this screen; it is not derived here.
    ''' </summary>
    Public Property AppScreenID As Global.System.Int32? = 396


    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button
    ''' <summary>
    ''' Being nullable, Nothing stays distinct from 0 or False, so code can tell an unset value from
    ''' a real one. This property and the flags below all start as Nothing.
    ''' </summary>
    Public Property DBUserID As Global.System.Int32? = Nothing
    Public Property HasTwoFactor As Boolean? = Nothing
    Public Property IsSingleSignOn As Boolean? = Nothing
    ''' <summary>
    ''' PrevDBUserID and PrevEmailAddress are kept apart from DBUserID and the email text box, so
    ''' they can hold a different value from the current input. Both start as Nothing.
    ''' </summary>
    Public Property PrevDBUserID As Global.System.Int32? = Nothing
    Public Property PrevEmailAddress As String = Nothing
    Public Property IsWebUser As Boolean? = Nothing
    Public Property DisplayNameTextBox_Label As Label
    Public Property DisplayNameTextBox As NonMaskedTextBox
    Public Property EmailAddressTextBox_Label As Label
    Public Property EmailAddressTextBox As NonMaskedTextBox
    Public Property IsActiveCheckBox_Label As Label
    Public Property IsActiveCheckBox As CheckBox
    Public Property IsEngineerCheckBox_Label As Label
    Public Property IsEngineerCheckBox As CheckBox
    Public Property IsRelationshipContactCheckBox_Label As Label
    Public Property IsRelationshipContactCheckBox As CheckBox
    Public Property OfficePhoneTextBox_Label As Label
    Public Property OfficePhoneTextBox As NonMaskedTextBox
    Public Property RegionIDComboBox_Label As Label
    Public Property RegionIDComboBox As ComboBox
    Public Property UserInitialsTextBox_Label As Label
    Public Property UserInitialsTextBox As NonMaskedTextBox
    Public Property UserNameTextBox_Label As Label
    Public Property UserNameTextBox As NonMaskedTextBox
    Public Property UserRoleIDComboBox_Label As Label
    Public Property UserRoleIDComboBox As ComboBox


    ''' <summary>
    ''' Builds every control in a fixed order. The caller must supply the configuration, which is
    ''' kept in _cfg.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration


        ' Both header labels use StyleHelper.GetFont with the same two False arguments and sizes
        ' 14 and 12. Only the title gets a fixed caption, so the subtitle starts with no caption.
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


        ' Close has a Name but no IsDataAction flag or security group. Save and Delete below are
        ' the opposite: they are flagged as data actions, tied to "Admin" and left without a Name.
        ' All three buttons are 29 high and set DefaultTabStop to False.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Admin"
        MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Admin"

        ' Required inputs pair IsRequired = True with a caption ending in " *". These are Display
        ' Name, Email Address, Initials, Username and User Role. Keep both settings in step when
        ' making a field required or optional.
        DisplayNameTextBox = New NonMaskedTextBox() With {.Name = "DisplayNameTextBox", .IsRequired = True, .MaxLength = 30, .Height = 23}
        DisplayNameTextBox.ControlPermissions.SecurityGroup = "Admin"
        DisplayNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        DisplayNameTextBox_Label = New Label() With {.Caption = "Display Name: *"}
        DisplayNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Email has the widest limit of any input, 100, against 30 for Display Name.
        EmailAddressTextBox = New NonMaskedTextBox() With {.Name = "EmailAddressTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
        EmailAddressTextBox.ControlPermissions.SecurityGroup = "Admin"
        EmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        EmailAddressTextBox_Label = New Label() With {.Caption = "Email Address: *"}
        EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Check boxes set neither IsRequired nor MaxLength. Their captions end in "?:" rather than
        ' ":".
        IsActiveCheckBox = New CheckBox() With {.Name = "IsActiveCheckBox", .Height = 23}
        IsActiveCheckBox.ControlPermissions.SecurityGroup = "Admin"
        IsActiveCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsActiveCheckBox_Label = New Label() With {.Caption = "Active?:"}
        IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"

        IsEngineerCheckBox = New CheckBox() With {.Name = "IsEngineerCheckBox", .Height = 23}
        IsEngineerCheckBox.ControlPermissions.SecurityGroup = "Admin"
        IsEngineerCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsEngineerCheckBox_Label = New Label() With {.Caption = "Engineer?:"}
        IsEngineerCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"

        IsRelationshipContactCheckBox = New CheckBox() With {.Name = "IsRelationshipContactCheckBox", .Height = 23}
        IsRelationshipContactCheckBox.ControlPermissions.SecurityGroup = "Admin"
        IsRelationshipContactCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsRelationshipContactCheckBox_Label = New Label() With {.Caption = "Relationship Contact?:"}
        IsRelationshipContactCheckBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Office Phone is optional: it has no IsRequired, its caption has no asterisk, and its
        ' limit is 50 characters.
        OfficePhoneTextBox = New NonMaskedTextBox() With {.Name = "OfficePhoneTextBox", .MaxLength = 50, .Height = 23}
        OfficePhoneTextBox.ControlPermissions.SecurityGroup = "Admin"
        OfficePhoneTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        OfficePhoneTextBox_Label = New Label() With {.Caption = "Office Phone:"}
        OfficePhoneTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Region is optional like Office Phone, while User Role below is the only required combo
        ' box.
        RegionIDComboBox = New ComboBox() With {.Name = "RegionIDComboBox", .Height = 23}
        RegionIDComboBox.ControlPermissions.SecurityGroup = "Admin"
        RegionIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        RegionIDComboBox_Label = New Label() With {.Caption = "Region:"}
        RegionIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' MaxLength is 4, the smallest limit among the inputs.
        UserInitialsTextBox = New NonMaskedTextBox() With {.Name = "UserInitialsTextBox", .IsRequired = True, .MaxLength = 4, .Height = 23}
        UserInitialsTextBox.ControlPermissions.SecurityGroup = "Admin"
        UserInitialsTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        UserInitialsTextBox_Label = New Label() With {.Caption = "Initials: *"}
        UserInitialsTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' Username allows 25 characters, five fewer than Display Name.
        UserNameTextBox = New NonMaskedTextBox() With {.Name = "UserNameTextBox", .IsRequired = True, .MaxLength = 25, .Height = 23}
        UserNameTextBox.ControlPermissions.SecurityGroup = "Admin"
        UserNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        UserNameTextBox_Label = New Label() With {.Caption = "Username: *"}
        UserNameTextBox_Label.ControlPermissions.SecurityGroup = "Admin"

        ' User Role is the one required combo box. Like Region, it has no MaxLength.
        UserRoleIDComboBox = New ComboBox() With {.Name = "UserRoleIDComboBox", .IsRequired = True, .Height = 23}
        UserRoleIDComboBox.ControlPermissions.SecurityGroup = "Admin"
        UserRoleIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        UserRoleIDComboBox_Label = New Label() With {.Caption = "User Role: *"}
        UserRoleIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"

    End Sub

End Class
End Namespace
