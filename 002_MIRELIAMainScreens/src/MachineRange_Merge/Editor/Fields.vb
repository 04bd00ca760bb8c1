' Creates and holds the controls and values of the merge screen. The constructor builds the header
' labels, the Save and Close buttons, a read-only name text box and the replacement combo with
' their labels. Each of these controls is assigned to the "Machine Ranges" security group, which
' Configuration.ApplyInitialPermissions later applies. The Close button's Name "CancelButton" is
' what Configuration.IsCancelButtonActive checks.
Imports CloudStreet.WinForms.Constants
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Layout.Panels
Imports CloudStreet.WinForms.Layout.Tables
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common.DAL.Framework
Imports System.Drawing

Namespace MachineRange_Merge.Editor
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The header labels are set through the IFields interface. The title is fixed here, and
        ' Refresh fills the subtitle with the range name.
        TryCast(Me, IFields).HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Merge Machine Range"}
        TryCast(Me, IFields).HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        'Controls
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Machine Ranges"
        MachineRangeNameTextBox = New NonMaskedTextBox() With {.Name = "MachineRangeNameTextBox", .Height = 23}
        MachineRangeNameTextBox.ControlPermissions.SecurityGroup = "Machine Ranges"
        ' Read-only by design, because it only displays the range being removed.
        MachineRangeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        MachineRangeNameTextBox_Label = New Label() With {.Caption = "Range to be Deleted:"}
        MachineRangeNameTextBox_Label.ControlPermissions.SecurityGroup = "Machine Ranges"
        NewMachineRangeIDComboBox = New ComboBox() With {.Name = "NewMachineRangeIDComboBox", .Height = 23}
        NewMachineRangeIDComboBox.ControlPermissions.SecurityGroup = "Machine Ranges"
        ' Enabled by design, because the replacement range is the one user choice on this screen.
        NewMachineRangeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        NewMachineRangeIDComboBox_Label = New Label() With {.Caption = "Replace with Range:"}
        NewMachineRangeIDComboBox_Label.ControlPermissions.SecurityGroup = "Machine Ranges"
    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label
    Public Property AppScreenID As Integer? = 1103
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    ''' <summary>
    ''' Nothing until RefreshControls copies it from the spawn parameters. After a successful save,
    ''' Main_Save replaces it with the procedure's return value.
    ''' </summary>
    Public Property MachineRangeID As Integer? = Nothing
    Public Property MachineRangeNameTextBox_Label As Label
    Public Property MachineRangeNameTextBox As NonMaskedTextBox
    Public Property NewMachineRangeIDComboBox_Label As Label
    Public Property NewMachineRangeIDComboBox As ComboBox

End Class
End Namespace
