' Builds and holds the controls and values of a machine-transfer editor screen: the header labels,
' the Save and Close buttons, and the destination-client selector, which is a required text box
' with a label and a ">>" button. The constructor creates every control at once, with its caption,
' font, size and permission settings, so each is ready as soon as the object exists. View reads
' these controls through a configuration's Fields property and places them into its layout. The
' nullable machine and client identifiers start as Nothing until callers set them.
Imports CloudStreet.WinForms.Controls
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Interfaces

Namespace Machine.Editor
    Public Class Fields
        Implements IFields
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the two header labels above, this one is not part of IFields and the constructor
        ''' does not create it, so it stays Nothing until assigned.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label
        Public Property AppScreenID As Integer? = 1027

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' The machine name and both machine IDs start as Nothing, so readers must handle an unset
        ''' value.
        ''' </summary>
        Public Property MachineFullName As String = Nothing
        Public Property MachineID As Integer? = Nothing
        Public Property ToMachineID As Integer? = Nothing

        Public Property ToClientIDSelector_Label As Label

        Public Property ToClientIDSelector As NonMaskedTextBox

        Public Property ToClientIDSelector_Button As Button

        ''' <summary>
        ''' This has no initializer, so it is also Nothing until a client is chosen.
        ''' </summary>
        Public Property ToClientID As Integer?

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' The title caption is fixed, while the subtitle below gets only a font and colour and
            ' no caption here.
            HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Transfer Machine"
            }

            HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label() With {
                .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' Both buttons are 29 pixels high and are left out of default tab order. Only Save is
            ' marked as a data action and tied to the "Machines" security group, so Close carries
            ' no such permission setting.
            MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button() With
                {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button() With
                {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "Machines"

            ' The lookup button is a data action under the same "Machines" group as Save.
            ToClientIDSelector_Button = New Button() With {.Caption = ">>", .IsDataAction = True}
            ToClientIDSelector_Button.ControlPermissions.SecurityGroup = "Machines"

            ' IsRequired marks the destination client as mandatory, which the asterisk in the
            ' label caption below reflects.
            ToClientIDSelector = New NonMaskedTextBox() With {.IsRequired = True, .Name = "ToClientIDSelector"}
            ToClientIDSelector.ControlPermissions.SecurityGroup = "Machines"
            ' Only the text box gets a design permission type, ReadOnly. The label and lookup button
            ' beside it carry the security group alone.
            ToClientIDSelector.ControlPermissions.DesignPermissionType =
                CloudStreet.WinForms.Security.PermissionType.ReadOnly
            ToClientIDSelector_Label = New Label() With {.Caption = "To Client: *"}
            ToClientIDSelector_Label.ControlPermissions.SecurityGroup = "Machines"
        End Sub
    End Class
End Namespace
