Namespace MachineControlSystem_Merge.Editor
''' <summary>
''' Builds the dialog's controls and holds the ID of the record to be merged away.
''' </summary>
Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields


    ' *************************************************************************
    ' THESE FIELDS ARE USED FOR SECURITY PURPOSES
    ' *************************************************************************
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' The subtitle gets a font and a yellow colour but no caption here, unlike the title, so its
    ''' text has to be assigned elsewhere before it shows anything.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Every new instance starts with this screen ID unless a caller assigns another value.
    ''' </summary>
    Public Property AppScreenID As Integer? = 1105
    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Starts as Nothing and nothing in this class assigns it, so the caller has to set it before
    ''' the dialog can refer to a record.
    ''' </summary>
    Public Property MachineControlSystemID As Integer? = Nothing

    ' *************************************************************************
    ' MAIN RECORD                                                                               
    ' *************************************************************************

    Public Property MachineControlSystemNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property MachineControlSystemNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ' *************************************************************************
    ' MACHINE CONTROL SYSTEMS                                                                               
    ' *************************************************************************

    Public Property NewMachineControlSystemIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property NewMachineControlSystemIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Stored once by the constructor before any control is built, and fixed after that.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Builds every control in a fixed order: the header labels, then the Close and Save buttons,
    ''' then the name box and the replacement combo, each with its label. The properties keep public
    ''' setters, so a caller can still swap a control after construction.
    ''' </summary>
    Public Sub New(ByVal configuration As Configuration)
        ' *********************************************************************
        ' *********************************************************************
        _cfg = configuration
        ' *********************************************************************
        ' CREATE THE HEADER PANEL TITLE AND SUBTITLE CONTROLS
        ' *********************************************************************
        Me.HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Drawing.Color.White, .Caption = "Merge Machine Control System"}
        Me.HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Drawing.Color.Yellow}

        ' Configuration.IsCancelButtonActive compares against this name.
        Dim cancelButton As New CloudStreet.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close"}
        ' Both buttons use height 29, while the text box and combo below use 23.
        cancelButton.Height = 29
        cancelButton.DefaultTabStop = False
        Me.MainCancelButton = cancelButton

        ' Unlike Close, this button gets no Name but is flagged with IsDataAction. It is also the
        ' only one of the two buttons placed in the security group.
        Dim saveButton As New CloudStreet.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save"}
        saveButton.Height = 29
        saveButton.DefaultTabStop = False
        Me.MainSaveButton = saveButton
        ' Every secured control shares the "Machine Control Systems" group. The permissions
        ' themselves are applied in Configuration.ApplyInitialPermissions.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "Machine Control Systems"

        ' This local has the same name as the property, so inside this Sub the bare name means the
        ' local. The Me qualifier is what reaches the property.
        Dim MachineControlSystemNameTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "MachineControlSystemNameTextBox"}
        MachineControlSystemNameTextBox.Height = 23
        Me.MachineControlSystemNameTextBox = MachineControlSystemNameTextBox

        Me.MachineControlSystemNameTextBox.ControlPermissions.SecurityGroup = "Machine Control Systems"
        ' Shows the record being deleted. It is read-only by design, and only the replacement
        ' combo is editable.
        Me.MachineControlSystemNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly
        Me.MachineControlSystemNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Control to be Deleted:"}

        Me.MachineControlSystemNameTextBox_Label.ControlPermissions.SecurityGroup = "Machine Control Systems"

        ' The combo is built the same way as the text box, with a local that shadows the property,
        ' so the Me qualifier is needed here too.
        Dim NewMachineControlSystemIDComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "NewMachineControlSystemIDComboBox"}
        NewMachineControlSystemIDComboBox.Height = 23
        Me.NewMachineControlSystemIDComboBox = NewMachineControlSystemIDComboBox

        Me.NewMachineControlSystemIDComboBox.ControlPermissions.SecurityGroup = "Machine Control Systems"
        ' Marked Enabled at design time, which sets it apart from the read-only name box above.
        Me.NewMachineControlSystemIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        ' The captions on these two labels pair the record shown as "to be Deleted" with the
        ' replacement picked in the combo.
        Me.NewMachineControlSystemIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Replace with Control:"}

        Me.NewMachineControlSystemIDComboBox_Label.ControlPermissions.SecurityGroup = "Machine Control Systems"

    End Sub
End Class

End Namespace
