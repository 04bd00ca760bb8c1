' Builds and holds the issue editor's controls and plain values, and acts as the IFields object
' for the header labels. The constructor creates the header labels, the Close and Save buttons,
' the client selector with its ">>" button and label, the title text box and the machine combo
' box. Every control except Close, the header labels and the sub-title label is placed in the
' "Issues" security group. ActionPriorityID, DueDate, IssueDetails, IssueID and ClientID are plain
' nullable values with no control of their own; DataBinder fills them and passes them to save.
' Controller attaches its handlers to these exact control instances, so this constructor must run
' first.
Namespace Issue.Editor

Public Class Fields
    Implements CloudStreet.WinForms.Interfaces.IFields

#Region " Declarations "

    Private ReadOnly _cfg As Configuration

#End Region

#Region " Constructors "

    Public Sub New(ByVal configuration As Configuration)

        _cfg = configuration

        'Control Initializations.

        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14.0F, False, False),
                                                                                     .ForeColor = Color.White,
                                                                                     .Caption = "Add Issue"}

        ' The sub-title gets no caption here, only its font and colour.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {.Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12.0F, False, False),
                                                                                        .ForeColor = Color.Yellow}

        ' Each control is configured as a local and then assigned to its property. The Close
        ' button is left out of the default tab order and has no security group.
        Dim CancelButton As New CloudStreet.WinForms.Controls.Buttons.Button

        With CancelButton

            .Name = "CancelButton"
            .Caption = "&Close"
            .Height = 29
            .DefaultTabStop = False

        End With

        MainCancelButton = CancelButton

        Dim SaveButton As New CloudStreet.WinForms.Controls.Buttons.Button

        With SaveButton

            ' Save and the ">>" button are flagged as data actions; Close is not.
            .IsDataAction = True
            .Caption = "&Save"
            .Height = 29
            .DefaultTabStop = False

        End With

        MainSaveButton = SaveButton

        MainSaveButton.ControlPermissions.SecurityGroup = "Issues"

        ClientIDSelector_Button = New CloudStreet.WinForms.Controls.Buttons.Button With {.Caption = ">>",
                                                                                           .IsDataAction = True}
        ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Issues"

        Dim ClientIDSelectorTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

        With ClientIDSelectorTextBox

            ' Marked required even though it is read-only, so a client must come from the selector
            ' button or from spawn parameters.
            .IsRequired = True
            .Name = "ClientIDSelector"

        End With
        ClientIDSelector = ClientIDSelectorTextBox

        ClientIDSelector.ControlPermissions.SecurityGroup = "Issues"
        ' Unlike the title and machine controls, the client text box gets design permission ReadOnly;
        ' the binder fills it with the client's name from ClientID.
        ClientIDSelector.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ClientIDSelector_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Client: *"}
        ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Issues"

        Dim IssueTitleTextBoxTextBox As New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

        With IssueTitleTextBoxTextBox

            .Name = "IssueTitleTextBox"
            .IsRequired = True
            ' The title is limited to 500 characters in the text box.
            .MaxLength = 500
            .Height = 23

        End With
        IssueTitleTextBox = IssueTitleTextBoxTextBox

        IssueTitleTextBox.ControlPermissions.SecurityGroup = "Issues"
        IssueTitleTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        IssueTitleTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Issue Title: *"}
        IssueTitleTextBox_Label.ControlPermissions.SecurityGroup = "Issues"

        Dim MachineIDComboBoxComboBox As New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

        With MachineIDComboBoxComboBox

            .Name = "MachineIDComboBox"
            .IsRequired = True
            .Height = 23

        End With
        MachineIDComboBox = MachineIDComboBoxComboBox

        MachineIDComboBox.ControlPermissions.SecurityGroup = "Issues"
        ' Design permission is Enabled, but the binder sets a dependency permission of ReadOnly while no
        ' client is chosen, and Enabled once one is.
        MachineIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        MachineIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {.Caption = "Machine: *"}
        MachineIDComboBox_Label.ControlPermissions.SecurityGroup = "Issues"

    End Sub

#End Region

#Region " Main Grid Control "

    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements CloudStreet.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label

    Public Property AppScreenID As Integer? = 1021

    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button

    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

#End Region

#Region " Content Panel Fields "

    ''' <summary>
    ''' Values with no control of their own: DataBinder loads them from the cache or from defaults,
    ''' and Main_Save passes them to the save call.
    ''' </summary>
    Public Property ActionPriorityID As Integer? = Nothing

    Public Property DueDate As Date? = Nothing

    Public Property IssueDetails As String = Nothing

    ''' <summary>
    ''' A value here marks the issue as existing; DataBinder branches on it throughout
    ''' RefreshControls.
    ''' </summary>
    Public Property IssueID As Integer? = Nothing

    Public Property ClientIDSelector_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property ClientIDSelector As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ClientIDSelector_Button As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' The key behind ClientIDSelector, which shows only the client's name; the machine combo is
    ''' enabled only while this has a value.
    ''' </summary>
    Public Property ClientID As Integer?

    Public Property IssueTitleTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property IssueTitleTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property MachineIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label

    Public Property MachineIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

#End Region

#Region " Control Collections "

#End Region

End Class

End Namespace
