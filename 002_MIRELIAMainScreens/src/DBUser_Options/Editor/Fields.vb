Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Helpers

Namespace DBUser_Options.Editor
''' <summary>
''' Holds the controls of the user options dialog.
''' </summary>
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property IsAutoCollapseFilterPanelCheckBox_Label As Label
    Public Property IsAutoCollapseFilterPanelCheckBox As CheckBox

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' The title caption is fixed here. The subtitle caption is set on each
        ' Configuration.Refresh from DataBinder.GetScreenSubTitle.
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "User Options"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' Configuration.IsCancelButtonActive compares the focused control's name with
        ' "CancelButton", so renaming this button breaks that check.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        ' Neither button is a default tab stop, so this check box is the only one of the three
        ' created with that setting left unchanged.
        IsAutoCollapseFilterPanelCheckBox = New CheckBox() With {.Name = "IsAutoCollapseFilterPanelCheckBox", .Height = 23}
        ' Configuration.ApplyInitialPermissions applies this design permission, together with the
        ' label's and the Save button's.
        IsAutoCollapseFilterPanelCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        IsAutoCollapseFilterPanelCheckBox_Label = New Label() With {.Caption = "Collapse Filters?:"}

    End Sub

End Class
End Namespace
