Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security

Namespace ContactLog_Client.Editor
''' <summary>
''' Holds the controls of a client's contact log entry, built once in the constructor: the client
''' (shown), contact, subject and notes, the action due and its completion, and the buttons.
''' </summary>
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The two header labels implement IFields. Both are placed in the header by the framework's
    ''' layout.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label

    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button
    Public Property Main_CompleteContactLogButton As Button

    ''' <summary>
    ''' The log entry being edited and the client it belongs to.
    ''' </summary>
    Public Property ContactLogID As Integer? = Nothing
    ''' <summary>
    ''' Set from the spawn parameters on first load, or from the loaded row for an existing entry.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing

    Public Property ClientNameTextBox_Label As Label
    Public Property ClientNameTextBox As NonMaskedTextBox

    Public Property ContactIDComboBox_Label As Label
    Public Property ContactIDComboBox As ComboBox

    Public Property SubjectTextBox_Label As Label
    Public Property SubjectTextBox As NonMaskedTextBox

    Public Property NotesTextBox_Label As Label
    Public Property NotesTextBox As NonMaskedTextBox

    Public Property ActionDateDatePicker_Label As Label
    Public Property ActionDateDatePicker As DatePicker

    Public Property ActionByUIDComboBox_Label As Label
    Public Property ActionByUIDComboBox As ComboBox

    Public Property ActionPriorityIDComboBox_Label As Label
    Public Property ActionPriorityIDComboBox As ComboBox

    Public Property CompletedDateTimeDateTimePicker_Label As Label
    Public Property CompletedDateTimeDateTimePicker As DateTimePicker

    Public Property CompletedByUIDComboBox_Label As Label
    Public Property CompletedByUIDComboBox As ComboBox

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title has a fixed caption. The subtitle is created without one.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Contact Log"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}

        ' The name "CancelButton" is what IsCancelButtonActive matches. This is the only button
        ' given no security group, so no permission is applied to it.
        MainCancelButton = New Button With {.Name = "CancelButton", .Height = 29, .DefaultTabStop = False, .Caption = "&Close"}

        ' Save and Delete are marked as data actions and share the "Contact Log" security group.
        ' ApplyInitialPermissions applies both buttons' permissions.
        MainSaveButton = New Button With {.IsDataAction = True, .Height = 29, .DefaultTabStop = False, .Caption = "&Save"}
        MainSaveButton.ControlPermissions.SecurityGroup = "Contact Log"

        MainDeleteButton = New Button With {.IsDataAction = True, .Height = 29, .DefaultTabStop = False, .Caption = "&Delete"}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Contact Log"

        ' Fills in the completion; the entry is completed when it is then saved.
        Main_CompleteContactLogButton = New Button With {.Name = "CompleteContactLog", .Height = 23, .Caption = "Co&mplete"}
        ' At 23 pixels it matches the entry controls rather than the 29-pixel bar buttons.
        Main_CompleteContactLogButton.ControlPermissions.SecurityGroup = "Contact Log"

        ' The client name is the only control designed as read-only. Every other control is
        ' designed as enabled, and each control and label gets its permission in
        ' ApplyInitialPermissions.
        ClientNameTextBox = New NonMaskedTextBox With {.Name = "ClientNameTextBox", .Height = 23}
        ClientNameTextBox.ControlPermissions.SecurityGroup = "Contact Log"
        ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ClientNameTextBox_Label = New Label With {.Caption = "Client:"}
        ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ContactIDComboBox = New ComboBox With {.Name = "ContactIDComboBox", .Height = 23}
        ContactIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
        ContactIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ContactIDComboBox_Label = New Label With {.Caption = "Contact:"}
        ContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' Subject is limited to 255 characters and required. The " *" in its caption marks it as
        ' required.
        SubjectTextBox = New NonMaskedTextBox With {.Name = "SubjectTextBox", .Height = 23, .MaxLength = 255, .IsRequired = True}
        SubjectTextBox.ControlPermissions.SecurityGroup = "Contact Log"
        SubjectTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        SubjectTextBox_Label = New Label With {.Caption = "Subject: *"}
        SubjectTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' Notes is multi-line, limited to 4000 characters and required, and its caption is starred
        ' like Subject's.
        NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .Height = 23, .MaxLength = 4000, .IsMultiLine = True, .IsRequired = True}
        NotesTextBox.ControlPermissions.SecurityGroup = "Contact Log"
        NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        NotesTextBox_Label = New Label With {.Caption = "Notes: *"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' The action date is a DatePicker for a day only. The completion uses a DateTimePicker so
        ' it can hold a time.
        ActionDateDatePicker = New DatePicker With {.Name = "ActionDateDatePicker", .Height = 23}
        ActionDateDatePicker.ControlPermissions.SecurityGroup = "Contact Log"
        ActionDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ActionDateDatePicker_Label = New Label With {.Caption = "Action Date:"}
        ActionDateDatePicker_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ActionByUIDComboBox = New ComboBox With {.Name = "ActionByUIDComboBox", .Height = 23}
        ActionByUIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
        ActionByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ActionByUIDComboBox_Label = New Label With {.Caption = "Action By:"}
        ActionByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ActionPriorityIDComboBox = New ComboBox With {.Name = "ActionPriorityIDComboBox", .Height = 23}
        ActionPriorityIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
        ActionPriorityIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        ActionPriorityIDComboBox_Label = New Label With {.Caption = "Priority:"}
        ActionPriorityIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        CompletedDateTimeDateTimePicker = New DateTimePicker With {.Name = "CompletedDateTimeDateTimePicker", .Height = 23}
        CompletedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Contact Log"
        CompletedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        CompletedDateTimeDateTimePicker_Label = New Label With {.Caption = "Completed:"}
        CompletedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Contact Log"

        CompletedByUIDComboBox = New ComboBox With {.Name = "CompletedByUIDComboBox", .Height = 23}
        CompletedByUIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
        CompletedByUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
        CompletedByUIDComboBox_Label = New Label With {.Caption = "Completed By:"}
        CompletedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' Shows a short day name, two-digit day, short month name and four-digit year. The
        ' completion format adds 24-hour hours and minutes.
        ActionDateDatePicker.FormatString = "ddd dd MMM yyyy"
        CompletedDateTimeDateTimePicker.FormatString = "ddd dd MMM yyyy HH:mm"
    End Sub
End Class
End Namespace
