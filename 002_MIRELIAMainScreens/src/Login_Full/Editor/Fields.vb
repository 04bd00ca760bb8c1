Imports CloudStreet.WinForms.Interfaces

Namespace Login_Full.Editor
''' <summary>
''' Holds the controls of the login dialog, built once in the constructor. None has a security
''' group: nobody is logged in yet.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' The two header labels are the only members that come from IFields, so code that works
    ''' through that interface sees the header but not the login inputs or buttons.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property UserNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property UserNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property PasswordTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property PasswordTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Sub New(configuration As Configuration)

        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Log In"}

        ' The subtitle reads APSV.AppDisplayName once, here, and Program.Main sets that value from
        ' App.config before it opens the login dialog.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow,
            .Caption = MIRELIA.Common.Helpers.APSV.AppDisplayName}

        ' A height of 29 fits the 30 px that the View's 40 px button row leaves after the cell's
        ' 10 px top padding.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Cancel"}

        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Log In"}

        ' The 50-character limit applies only to what is typed. Program.LogIn connects as
        ' AppNamespace_UserName, so the account name on the server is longer by the namespace and
        ' the underscore.
        UserNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "UserNameTextBox",
            .IsRequired = True,
            .Height = 23,
            .MaxLength = 50}

        UserNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "User Name: *"}

        ' Both inputs are 23 px high, which is what the View's 29 px rows leave after the cells' 6
        ' px bottom padding.
        PasswordTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "PasswordTextBox",
            .IsRequired = True,
            .IsPassword = True,
            .Height = 23,
            .MaxLength = 128}

        ' The asterisk in this caption and in the user name's caption marks the two inputs that
        ' set IsRequired.
        PasswordTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Password: *"}

    End Sub

End Class
End Namespace
