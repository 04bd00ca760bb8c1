' Creates every control on the add-action screen once, in the constructor, and exposes them as
' properties, some through IFields. The constructor builds the header labels, the two main buttons
' and seven input-and-label pairs with fixed fonts, captions, heights and length limits, and then
' applies their security settings. The remaining properties are nullable context values that the
' constructor never touches. All of them start as Nothing except AppScreenID.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security

Namespace IssueAction_Add.Editor
    ''' <summary>
    ''' Builds every control on the add-action screen. Each input and its label belong to the
    ''' "Issues" security group, and each input, unlike its label, sets its design permission type
    ''' to Enabled.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Configuration supplied at construction; being ReadOnly, it is fixed here for the life of
        ''' the object.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Every control property is assigned here, so each one is non-Nothing as soon as the
        ''' object exists, except HeaderPanelUserInfoLabel, which this constructor never sets.
        ''' </summary>
        Sub New(ByVal configuration As Configuration)

            _cfg = configuration


            ' The title gets a 14-point white font and a fixed caption. The subtitle below gets
            ' 12-point yellow and no caption, so its text has to be set after construction.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Add New Action"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }


            'MAIN BUTTONS
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Both main buttons have DefaultTabStop turned off. Save joins the Issues security
            ' group but, unlike the inputs, gets no design permission type, and Close gets neither
            ' setting.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False} : MainSaveButton.ControlPermissions.SecurityGroup = "Issues"
            ' Multi-line action text is capped at 2000 characters, while the issue details box
            ' allows 2500 and the single-line issue title allows 500.
            ActionDetailsTextBox = New NonMaskedTextBox With {.Name = "ActionDetailsTextBox", .MaxLength = 2000, .IsMultiLine = True, .Height = 23}
            ActionDetailsTextBox.ControlPermissions.SecurityGroup = "Issues"
            ActionDetailsTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ActionDetailsTextBox_Label = New Label With {.Caption = "Action Details:"}
            ActionDetailsTextBox_Label.ControlPermissions.SecurityGroup = "Issues"
            ' This is the only control marked IsRequired, which matches the asterisk in its label
            ' caption "Issue Priority: *".
            ActionPriorityIDComboBox = New ComboBox With {.Name = "ActionPriorityIDComboBox", .IsRequired = True, .Height = 23}
            ActionPriorityIDComboBox.ControlPermissions.SecurityGroup = "Issues"
            ActionPriorityIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ActionPriorityIDComboBox_Label = New Label With {.Caption = "Issue Priority: *"}
            ActionPriorityIDComboBox_Label.ControlPermissions.SecurityGroup = "Issues"
            IssueDetailsTextBox = New NonMaskedTextBox With {.Name = "IssueDetailsTextBox", .MaxLength = 2500, .IsMultiLine = True, .Height = 23}
            IssueDetailsTextBox.ControlPermissions.SecurityGroup = "Issues"
            IssueDetailsTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            IssueDetailsTextBox_Label = New Label With {.Caption = "Issue Details:"}
            IssueDetailsTextBox_Label.ControlPermissions.SecurityGroup = "Issues"
            IssueTitleTextBox = New NonMaskedTextBox With {.Name = "IssueTitleTextBox", .MaxLength = 500, .Height = 23}
            IssueTitleTextBox.ControlPermissions.SecurityGroup = "Issues"
            IssueTitleTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            IssueTitleTextBox_Label = New Label With {.Caption = "OR New Issue:"}
            IssueTitleTextBox_Label.ControlPermissions.SecurityGroup = "Issues"
            Close_IssueCheckBox = New CheckBox With {.Name = "Close_IssueCheckBox", .Height = 23}
            Close_IssueCheckBox.ControlPermissions.SecurityGroup = "Issues"
            Close_IssueCheckBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Close_IssueCheckBox_Label = New Label With {.Caption = "Close Issue?:"}
            Close_IssueCheckBox_Label.ControlPermissions.SecurityGroup = "Issues"
            AddedByUIDComboBox = New ComboBox With {.Name = "AddedByUIDComboBox", .Height = 23}
            AddedByUIDComboBox.ControlPermissions.SecurityGroup = "Issues"
            AddedByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            AddedByUIDComboBox_Label = New Label With {.Caption = "Action By:"}
            AddedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Issues"
            PrevIssueIDComboBox = New ComboBox With {.Name = "PrevIssueIDComboBox", .Height = 23}
            PrevIssueIDComboBox.ControlPermissions.SecurityGroup = "Issues"
            PrevIssueIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            PrevIssueIDComboBox_Label = New Label With {.Caption = "Machine Issue:"}
            PrevIssueIDComboBox_Label.ControlPermissions.SecurityGroup = "Issues"

        End Sub

        'Define the controls
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' It is not part of IFields and is not created by the constructor, so it stays Nothing
        ''' until other code assigns it.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label

        'Declare and initialize every variable that comes in from the spawning screen (gather)
        Public Property AppScreenID As Integer? = 1043

        ''' <summary>
        ''' Both buttons are created in the constructor rather than at declaration, so they exist
        ''' only once New has run.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' None of these context keys is set by the constructor, so code reading them must handle
        ''' Nothing.
        ''' </summary>
        Public Property ActionID As Integer? = Nothing
        Public Property ClientID As Integer? = Nothing
        Public Property IssueID As Integer? = Nothing
        Public Property JobID As Integer? = Nothing
        Public Property MachineID As Integer? = Nothing

        ''' <summary>
        ''' SubtitleText is independent of HeaderPanelSubTitleLabel's Caption, which the constructor
        ''' leaves unset; copying one into the other is up to the code using this class.
        ''' </summary>
        Public Property SubtitleText As String = Nothing
        Public Property DueDate As Date? = Nothing

        'The field controls
        Public Property ActionDetailsTextBox_Label As Label
        ''' <summary>
        ''' Each label is paired with the input declared right after it only by name and
        ''' construction order; neither object holds a reference to the other.
        ''' </summary>
        Public Property ActionDetailsTextBox As NonMaskedTextBox
        Public Property ActionPriorityIDComboBox_Label As Label
        Public Property ActionPriorityIDComboBox As ComboBox
        Public Property IssueDetailsTextBox_Label As Label
        Public Property IssueDetailsTextBox As NonMaskedTextBox
        Public Property IssueTitleTextBox_Label As Label
        Public Property IssueTitleTextBox As NonMaskedTextBox
        Public Property Close_IssueCheckBox_Label As Label
        Public Property Close_IssueCheckBox As CheckBox
        Public Property AddedByUIDComboBox_Label As Label
        Public Property AddedByUIDComboBox As ComboBox
        Public Property PrevIssueIDComboBox_Label As Label
        Public Property PrevIssueIDComboBox As ComboBox

    End Class
End Namespace
