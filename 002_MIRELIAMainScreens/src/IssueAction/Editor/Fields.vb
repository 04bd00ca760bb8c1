' Builds the controls for an issue action editor: a title and subtitle label for the header,
' Close, Save and Delete buttons, and four input controls, each paired with a caption label. All
' of it is created once in the constructor and styled with StyleHelper fonts and fixed heights.
' Every control except the header labels and the Close button is put in the "Sales" security
' group. Nullable ID and state properties sit beside the controls and start as Nothing, so a
' caller can fill them in before the screen uses them.
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes

Imports CloudStreet.WinForms.Interfaces
Imports MIRELIA.Common.Helpers
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Events

Namespace IssueAction.Editor
Public Class Fields : Implements IFields

    ''' <summary>
    ''' Configuration handed to the constructor, kept read-only for the life of this instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property AppScreenID As Integer? = 1044

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    Public Property MainDeleteButton As Button

    ''' <summary>
    ''' These are nullable, so an unset record or flag stays Nothing instead of reading as 0 or
    ''' False.
    ''' </summary>
    Public Property ActionID As Integer? = Nothing
    Public Property IssueID As Integer? = Nothing
    Public Property IsComplete As Boolean? = Nothing
    Public Property ClientID As Integer? = Nothing
    Public Property MachineID As Integer? = Nothing
    Public Property ActionDetailsTextBox_Label As Label
    Public Property ActionDetailsTextBox As NonMaskedTextBox
    Public Property Close_IssueCheckBox_Label As Label
    Public Property Close_IssueCheckBox As CheckBox
    Public Property JobIDComboBox_Label As Label
    Public Property JobIDComboBox As ComboBox
    Public Property AddedByUIDComboBox_Label As Label
    Public Property AddedByUIDComboBox As ComboBox
    ''' <summary>
    ''' Everything except HeaderPanelUserInfoLabel is created here, so that property stays Nothing
    ''' until a caller assigns it.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14),
            .ForeColor = System.Drawing.Color.White,
            .Caption = "Action"
        }
        ' The subtitle has no caption set here. It is two points smaller than the title and drawn
        ' in yellow.
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12),
            .ForeColor = System.Drawing.Color.Yellow
        }

        ' Close gets no security group and no IsDataAction flag, unlike Save and Delete below.
        MainCancelButton = New Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}

        MainSaveButton = New Button With {.IsDataAction = True, .Height = 29, .Caption = "&Save", .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Sales"

        MainDeleteButton = New Button With {.IsDataAction = True, .Height = 29, .Caption = "&Delete", .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Sales"

        ' Input is capped at 2000 characters. The box is multi-line even though its starting
        ' height matches the single-line inputs.
        ActionDetailsTextBox = New NonMaskedTextBox With {.Name = "ActionDetailsTextBox", .MaxLength = 2000, .IsMultiLine = True, .Height = 23}
        ActionDetailsTextBox.ControlPermissions.SecurityGroup = "Sales"
        ' Only the four input controls are marked Enabled. Their labels just share the security
        ' group.
        ActionDetailsTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        ActionDetailsTextBox_Label = New Label With {.Caption = "Action Details:"}
        ActionDetailsTextBox_Label.ControlPermissions.SecurityGroup = "Sales"

        Close_IssueCheckBox = New CheckBox With {.Name = "Close_IssueCheckBox", .Height = 23}
        Close_IssueCheckBox.ControlPermissions.SecurityGroup = "Sales"
        Close_IssueCheckBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        Close_IssueCheckBox_Label = New Label With {.Caption = "Close Issue?:"}
        Close_IssueCheckBox_Label.ControlPermissions.SecurityGroup = "Sales"

        ' No items are added to either combo box here. Their names line up with the
        ' JobIDComboBox_CACHEITEM and AddedByUIDComboBox_CACHEITEM cache handles kept in
        ' SCREENDATA.
        JobIDComboBox = New ComboBox With {.Name = "JobIDComboBox", .Height = 23}
        JobIDComboBox.ControlPermissions.SecurityGroup = "Sales"
        JobIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        JobIDComboBox_Label = New Label With {.Caption = "Service Call No:"}
        JobIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

        AddedByUIDComboBox = New ComboBox With {.Name = "AddedByUIDComboBox", .Height = 23}
        AddedByUIDComboBox.ControlPermissions.SecurityGroup = "Sales"
        AddedByUIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled
        AddedByUIDComboBox_Label = New Label With {.Caption = "Action By:"}
        AddedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Sales"

    End Sub


End Class
End Namespace
