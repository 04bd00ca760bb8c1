Imports CloudStreet.WinForms.Interfaces

Namespace About.Editor
''' <summary>
''' Holds the read-only controls of the About box: the program's name and version and the database's version.
''' </summary>
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Header labels that the View places in the coloured header; IFields exposes the title and
    ''' subtitle labels.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label

    Public Property [AppScreenID] As Integer? = 1047

    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property ApplicationNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ApplicationNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ProgramVersionTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ProgramVersionTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property DatabaseVersionTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property DatabaseVersionTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Creates every control once; the View arranges the controls and the DataBinder fills their
    ''' values.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title text is fixed; the subtitle gets a font and a colour here but no caption.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "About"}

        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow}

        ' The & in the caption makes C the access key, which matches the Alt+C shortcut in
        ' BusinessLogic.KeyDown. A height of 29 fits the 40-high button row once its top padding
        ' of 10 is taken off.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Close"}

        ' A height of 23 equals the View's 29-high row less its bottom padding of 6. Each text box
        ' is ReadOnly by design, and Configuration.ApplyInitialPermissions applies that.
        ApplicationNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ApplicationNameTextBox",
            .Height = 23}
        ' Every control in this class uses the same security group.
        ApplicationNameTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        ApplicationNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ' Labels get a security group but no design permission type.
        ApplicationNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Program:"}
        ApplicationNameTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        ' Shows the assembly version that DataBinder reads.
        ProgramVersionTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ProgramVersionTextBox",
            .Height = 23}
        ProgramVersionTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        ProgramVersionTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ProgramVersionTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Program Version:"}
        ProgramVersionTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

        ' Shows the VERSIONNUMBER that DataBinder reads from the database.
        DatabaseVersionTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "DatabaseVersionTextBox",
            .Height = 23}
        DatabaseVersionTextBox.ControlPermissions.SecurityGroup = "Universal Full Access"
        DatabaseVersionTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        DatabaseVersionTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Database Version:"}
        DatabaseVersionTextBox_Label.ControlPermissions.SecurityGroup = "Universal Full Access"

    End Sub
End Class
End Namespace
