' Builds and styles the part editor's controls in one constructor and exposes them as properties
' for the screen to place and bind. Each input and its label join the "Parts" security group.
' Inputs also get a design permission type: Enabled for the editable fields and ReadOnly for the
' part type box. Length limits, the required flag and multi-line mode are fixed here on the text
' boxes. The two nullable identifiers start as Nothing and are not set by the constructor.
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Interfaces

Namespace Part.Editor
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' Being ReadOnly, this can only be assigned in the constructor, so it keeps the configuration
    ''' passed at construction for the object's lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Unlike the two header labels above, this one is not part of IFields and is not created in
    ''' the constructor, so it stays Nothing until assigned from outside.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Starts at 1025, but it is nullable and settable, so callers may replace or clear it.
    ''' </summary>
    Public Property [AppScreenID] As Integer? = 1025

    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Both identifiers start as Nothing, and nothing in this class assigns them afterwards.
    ''' </summary>
    Public Property OrderTypeID As Integer? = Nothing
    Public Property PartID As Integer? = Nothing

    Public Property IsActiveCheckBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property IsActiveCheckBox As CloudStreet.WinForms.Controls.CheckBoxes.CheckBox

    Public Property PartCodeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PartCodeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property PartDetailsTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PartDetailsTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property PartNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PartNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property PartRemarksTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PartRemarksTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property OrderTypeNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property OrderTypeNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The header labels get no security group, so the "Parts" permissions do not govern them.
        ' The subtitle gets a font and colour but no caption here, so its text must be set
        ' elsewhere.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Part"}

        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow}

        ' Close is the only button given a Name, and it has neither IsDataAction nor a security
        ' group. Save and Delete have both. All three buttons are 29 high against 23 for the
        ' inputs, and none is a default tab stop.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Close"}

        ' Save and Delete are both marked IsDataAction and join the "Parts" group, so they fall
        ' under the same permissions as the fields they act on.
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Save"}
        MainSaveButton.ControlPermissions.SecurityGroup = "Parts"

        MainDeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Delete"}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Parts"

        IsActiveCheckBox = New CloudStreet.WinForms.Controls.CheckBoxes.CheckBox With {
            .Name = "IsActiveCheckBox",
            .Height = 23}
        IsActiveCheckBox.ControlPermissions.SecurityGroup = "Parts"
        ' Inputs get Enabled as their design permission type. Labels get only the group, with no
        ' permission type.
        IsActiveCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        IsActiveCheckBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Active?:"}
        IsActiveCheckBox_Label.ControlPermissions.SecurityGroup = "Parts"

        ' The single-line code field allows 50 characters. Details and remarks below allow 500 and
        ' are multi-line, and the name field allows 100.
        PartCodeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "PartCodeTextBox",
            .Height = 23,
            .MaxLength = 50}
        PartCodeTextBox.ControlPermissions.SecurityGroup = "Parts"
        PartCodeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        PartCodeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Part Code:"}
        PartCodeTextBox_Label.ControlPermissions.SecurityGroup = "Parts"

        PartDetailsTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "PartDetailsTextBox",
            .Height = 23,
            .MaxLength = 500,
            .IsMultiLine = True}
        PartDetailsTextBox.ControlPermissions.SecurityGroup = "Parts"
        PartDetailsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        PartDetailsTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Part Details:"}
        PartDetailsTextBox_Label.ControlPermissions.SecurityGroup = "Parts"

        ' Part name is the only field marked IsRequired. Its label caption reads "Part
        ' Description: *", and the trailing asterisk marks the field as required.
        PartNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "PartNameTextBox",
            .IsRequired = True,
            .Height = 23,
            .MaxLength = 100}
        PartNameTextBox.ControlPermissions.SecurityGroup = "Parts"
        PartNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        PartNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Part Description: *"}
        PartNameTextBox_Label.ControlPermissions.SecurityGroup = "Parts"

        PartRemarksTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "PartRemarksTextBox",
            .Height = 23,
            .MaxLength = 500,
            .IsMultiLine = True}
        PartRemarksTextBox.ControlPermissions.SecurityGroup = "Parts"
        PartRemarksTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        PartRemarksTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Remarks:"}
        PartRemarksTextBox_Label.ControlPermissions.SecurityGroup = "Parts"

        ' No MaxLength is set here, unlike the other text boxes.
        OrderTypeNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "OrderTypeNameTextBox",
            .Height = 23}
        OrderTypeNameTextBox.ControlPermissions.SecurityGroup = "Parts"
        ' Part type uses ReadOnly rather than Enabled, and it is the only input here with that
        ' permission type.
        OrderTypeNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        OrderTypeNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Part Type:"}
        OrderTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "Parts"

    End Sub
End Class
End Namespace
