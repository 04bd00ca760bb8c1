Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers

Namespace DBUserRoleSecurity.Editor
''' <summary>
''' Holds the controls of the role permission editor; every control belongs to the Admin group.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' The constructor builds every control of the editor once: the header title and subtitle
    ''' labels, the Close and Save buttons, two read-only text boxes and a required permission type
    ''' combo, each input with its caption label. Controller attaches handlers to the two buttons
    ''' and the combo, View places these same instances, and DataBinder fills them. Only the combo
    ''' and Save are given the Admin security group here; the other controls get no group.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    ''' <summary>
    ''' This stays Nothing until DataBinder.RefreshControls copies it from the spawn parameters, and
    ''' Main_Save passes it to the data layer.
    ''' </summary>
    Public Property UserRoleSecurityID As Integer? = Nothing
    Public Property UserRoleNameTextBox_Label As Label
    Public Property UserRoleNameTextBox As NonMaskedTextBox
    Public Property SecurityGroupNameTextBox_Label As Label
    Public Property SecurityGroupNameTextBox As NonMaskedTextBox
    Public Property PermissionTypeIDComboBox_Label As Label
    Public Property PermissionTypeIDComboBox As ComboBox

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Role Permission"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' The Close button is named CancelButton, while Save is left unnamed.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        UserRoleNameTextBox = New NonMaskedTextBox() With {.Name = "UserRoleNameTextBox", .Height = 23}
        ' This box is read-only by design: DataBinder writes the role name here and nothing saves
        ' it back.
        UserRoleNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        UserRoleNameTextBox_Label = New Label() With {.Caption = "User Role:"}

        SecurityGroupNameTextBox = New NonMaskedTextBox() With {.Name = "SecurityGroupNameTextBox", .Height = 23}
        SecurityGroupNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        SecurityGroupNameTextBox_Label = New Label() With {.Caption = "Security Group:"}

        ' IsRequired matches the asterisk in the label caption.
        PermissionTypeIDComboBox = New ComboBox() With {.Name = "PermissionTypeIDComboBox", .IsRequired = True, .Height = 23}
        PermissionTypeIDComboBox.ControlPermissions.SecurityGroup = "Admin"
        PermissionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        PermissionTypeIDComboBox_Label = New Label() With {.Caption = "Permission Type: *"}
        ' Close gets no security group, and Save does.
        MainSaveButton.ControlPermissions.SecurityGroup = "Admin"

    End Sub

End Class
End Namespace
