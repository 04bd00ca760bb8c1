Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers

Namespace DBUserPassword.Editor
''' <summary>
''' Holds the controls of the change password dialog.
''' </summary>
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The two header labels are exposed through IFields; View places them in the header panel.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' Controller wires both buttons' Click events to BusinessLogic handlers.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property CurrentPasswordTextBox_Label As Label
    ''' <summary>
    ''' Controller wires TextChanged on each box. DataBinder reads Value in Main_PreSave and
    ''' Main_Save and clears it in RefreshControls.
    ''' </summary>
    Public Property CurrentPasswordTextBox As NonMaskedTextBox
    Public Property NewPasswordTextBox_Label As Label
    Public Property NewPasswordTextBox As NonMaskedTextBox
    Public Property ConfirmPasswordTextBox_Label As Label
    Public Property ConfirmPasswordTextBox As NonMaskedTextBox

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' Only the title gets a caption here; the subtitle label is created empty.
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Change Password"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' Only the Cancel button is given a Name. Neither button is a default tab stop, and only
        ' Save is marked IsDataAction.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        ' All three boxes are required, marked IsPassword, limited to 128 characters and 23 pixels
        ' high. 23 plus the 6 pixel bottom padding from View.AddFieldRow fills its 29 pixel row.
        CurrentPasswordTextBox = New NonMaskedTextBox() With {.Name = "CurrentPasswordTextBox", .IsRequired = True, .IsPassword = True, .MaxLength = 128, .Height = 23}
        CurrentPasswordTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ' The asterisk in each caption matches IsRequired = True on the box.
        CurrentPasswordTextBox_Label = New Label() With {.Caption = "Current Password: *"}

        NewPasswordTextBox = New NonMaskedTextBox() With {.Name = "NewPasswordTextBox", .IsRequired = True, .IsPassword = True, .MaxLength = 128, .Height = 23}
        NewPasswordTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        NewPasswordTextBox_Label = New Label() With {.Caption = "New Password: *"}

        ConfirmPasswordTextBox = New NonMaskedTextBox() With {.Name = "ConfirmPasswordTextBox", .IsRequired = True, .IsPassword = True, .MaxLength = 128, .Height = 23}
        ConfirmPasswordTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ConfirmPasswordTextBox_Label = New Label() With {.Caption = "Confirm New Password: *"}

    End Sub

End Class
End Namespace
