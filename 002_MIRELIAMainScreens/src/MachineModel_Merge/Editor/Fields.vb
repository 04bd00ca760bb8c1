' Builds and holds every control of the merge-model screen plus the two id values the DataBinder
' works on. The constructor creates the header labels, Close and Save buttons, two read-only text
' boxes showing the model to delete and its range, and the combo choosing the replacement model.
' Each data control, its label and the Save button go under the same "Machine Models" security
' group. DataBinder later fills the controls and switches the combo's dependency permission by
' range, on top of the design permissions set here.
Option Explicit On
Option Strict On

Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security



Namespace MachineModel_Merge.Editor

    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            Me.HeaderPanelTitleLabel = New Label _
            With {.Font = StyleHelper.GetFont(14, False, False), _
                .ForeColor = System.Drawing.Color.White, _
                .Caption = "Merge Machine Model"}
            Me.HeaderPanelSubTitleLabel = New Label _
            With {.Font = StyleHelper.GetFont(12, False, False), _
                .ForeColor = System.Drawing.Color.Yellow}

            Me.MainCancelButton = New Button _
            With {.Name = "CancelButton", _
                .Caption = "&Close", _
                .Height = 29, _
                .DefaultTabStop = False}

            Me.MainSaveButton = New Button _
            With {.IsDataAction = True, _
                .Caption = "&Save", _
                .Height = 29, _
                .DefaultTabStop = False}
            ' Save shares the field controls' security group; Close is given none.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Machine Models"


            Me.MachineModelNumberTextBox = New NonMaskedTextBox _
            With {.Name = "MachineModelNumberTextBox", _
                .Height = 23}
            Me.MachineModelNumberTextBox.ControlPermissions.SecurityGroup = "Machine Models"
            ' Design permission ReadOnly keeps the model number display-only; DataBinder writes
            ' its value from the loaded row.
            Me.MachineModelNumberTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Me.MachineModelNumberTextBox_Label = New Label _
            With {.Caption = "Model to be Deleted:"}
            Me.MachineModelNumberTextBox_Label.ControlPermissions.SecurityGroup = "Machine Models"
            Me.MachineRangeNameTextBox = New NonMaskedTextBox _
            With {.Name = "MachineRangeNameTextBox", _
                .Height = 23}
            Me.MachineRangeNameTextBox.ControlPermissions.SecurityGroup = "Machine Models"
            Me.MachineRangeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Me.MachineRangeNameTextBox_Label = New Label _
            With {.Caption = "Machine Range:"}
            Me.MachineRangeNameTextBox_Label.ControlPermissions.SecurityGroup = "Machine Models"
            Me.NewMachineModelIDComboBox = New ComboBox _
            With {.Name = "NewMachineModelIDComboBox", _
                .Height = 23}
            Me.NewMachineModelIDComboBox.ControlPermissions.SecurityGroup = "Machine Models"
            ' Enabled by design, but DataBinder sets DependencyPermissionType to ReadOnly whenever
            ' no range id is known, so the combo is usable only once a model with a range has
            ' loaded.
            Me.NewMachineModelIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Me.NewMachineModelIDComboBox_Label = New Label _
            With {.Caption = "Replace with Model:"}
            Me.NewMachineModelIDComboBox_Label.ControlPermissions.SecurityGroup = "Machine Models"

        End Sub

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' Not part of IFields, and the constructor leaves it Nothing.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property AppScreenID As Integer? = 1104 'MachineModel_MergeEditor

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        'Auto-Generated Template Version: 2023.09.13.00
        'Auto-Generated Template Type: VBNetFormEditor.txt

        Public Property MachineModelID As Integer? = Nothing
        ''' <summary>
        ''' Filled from the loaded model row by RefreshControls and gates the replacement combo;
        ''' MachineModelID above is the model being merged away and is overwritten with the merge
        ''' result after a successful save.
        ''' </summary>
        Public Property MachineRangeID As Integer? = Nothing

        ''' <summary>
        ''' Each data control has a _Label partner carrying its caption, and both sit in the Machine
        ''' Models security group.
        ''' </summary>
        Public Property MachineModelNumberTextBox_Label As Label
        Public Property MachineModelNumberTextBox As NonMaskedTextBox
        Public Property MachineRangeNameTextBox_Label As Label
        Public Property MachineRangeNameTextBox As NonMaskedTextBox
        Public Property NewMachineModelIDComboBox_Label As Label
        Public Property NewMachineModelIDComboBox As ComboBox

    End Class

End Namespace
