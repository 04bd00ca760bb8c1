Imports CloudStreet.WinForms.Interfaces

Namespace ContactLog_Supplier.Editor
''' <summary>
''' Holds the controls of the supplier contact log editor, built once in the constructor. Every
''' control gets the "Contact Log" security group, and editable inputs also get a design
''' permission type.
''' </summary>
Public Class Fields
    Implements IFields

    ''' <summary>
    ''' The configuration that owns these fields, kept for the life of the object.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Only the two header labels are reached through IFields. The View puts the title in the
    ''' header's first 32-pixel row and this subtitle in the second.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel

    ''' <summary>
    ''' The toolbar buttons are not part of IFields, so code that holds only the interface cannot
    ''' reach them. The View reads them from the concrete Fields and lays out Delete, Cancel and
    ''' Save from left to right.
    ''' </summary>
    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property Main_CompleteContactLogButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Both IDs start as Nothing; the data binder sets them from the spawn parameters or the row.
    ''' </summary>
    Public Property SupplierID As Integer? = Nothing
    Public Property ContactLogID As Integer? = Nothing

    ''' <summary>
    ''' Each input has a matching _Label property. The View puts the label in a 150-pixel cell and
    ''' the input in the rest of the same row, so adding a field means adding both properties and a
    ''' row there.
    ''' </summary>
    Public Property SupplierNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SupplierNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ContactIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ContactIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property SubjectTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SubjectTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property NotesTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property NotesTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ActionDateDatePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ActionDateDatePicker As CloudStreet.WinForms.Controls.DateTimePickers.DatePicker
    Public Property ActionByUIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ActionByUIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ActionPriorityIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ActionPriorityIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox
    Public Property CompletedDateTimeDateTimePicker_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property CompletedDateTimeDateTimePicker As CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker
    Public Property CompletedByUIDComboBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property CompletedByUIDComboBox As CloudStreet.WinForms.Controls.ComboBoxes.ComboBox

    ''' <summary>
    ''' Every control is created once here, and the View copies these references into its cells.
    ''' Replacing a property after the screen is built would leave the old control on screen.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' Size 14 in white, drawn on the header column's application colour. The subtitle below
        ' uses size 12 in yellow.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Supplier Contact Log"}

        ' No caption is set here, so the subtitle starts empty.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow}

        ' The first caption is the one ResetCaption restores; Main_RefreshControlPermissions shows
        ' "&Cancel" while there are unsaved edits.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Close"}

        ' Save, Delete and Complete are marked IsDataAction and Cancel is not. The three toolbar
        ' buttons are 29 pixels high and are left out of the default tab order.
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Save"}
        ' Buttons and labels get only the security group. Only the editable inputs also get a
        ' design permission type.
        MainSaveButton.ControlPermissions.SecurityGroup = "Contact Log"

        MainDeleteButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Delete"}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Contact Log"

        ' At 23 pixels this button matches the inputs in the completed row it shares, not the
        ' 29-pixel toolbar buttons. It also keeps its default tab stop.
        Main_CompleteContactLogButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "MAIN_COMPLETECONTACTLOGBUTTON",
            .IsDataAction = True,
            .Height = 23,
            .Caption = "Co&mplete"}
        Main_CompleteContactLogButton.ControlPermissions.SecurityGroup = "Contact Log"

        SupplierNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "SupplierNameTextBox",
            .Height = 23}
        SupplierNameTextBox.ControlPermissions.SecurityGroup = "Contact Log"
        ' The supplier name is the one input designed ReadOnly. Every other input is designed
        ' Enabled.
        SupplierNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        SupplierNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Supplier:"}
        SupplierNameTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' Like the other combo boxes, the contact list has no IsRequired flag, so its label
        ' carries no asterisk.
        ContactIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ContactIDComboBox",
            .Height = 23}
        ContactIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
        ContactIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        ContactIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Contact:"}
        ContactIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' Subject and Notes are the only inputs marked IsRequired, and only their captions carry
        ' the trailing asterisk. Keep the flag and the caption in step when changing either one.
        SubjectTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "SubjectTextBox",
            .Height = 23,
            .IsRequired = True,
            .MaxLength = 255}
        SubjectTextBox.ControlPermissions.SecurityGroup = "Contact Log"
        SubjectTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        SubjectTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Subject: *"}
        SubjectTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' The control is 23 pixels high like the others, but the View gives the notes row 145
        ' pixels so the multi-line box has room. MaxLength allows 4000 characters here, against
        ' 255 for Subject.
        NotesTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "NotesTextBox",
            .Height = 23,
            .IsRequired = True,
            .MaxLength = 4000,
            .IsMultiLine = True}
        NotesTextBox.ControlPermissions.SecurityGroup = "Contact Log"
        NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        NotesTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Notes: *"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' The action date uses a DatePicker, while the completed value uses a DateTimePicker, so
        ' only the completion carries a time of day.
        ActionDateDatePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DatePicker With {
            .Name = "ActionDateDatePicker",
            .Height = 23}
        ActionDateDatePicker.ControlPermissions.SecurityGroup = "Contact Log"
        ActionDateDatePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        ActionDateDatePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Action Date:"}
        ActionDateDatePicker_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' Each of the four combo boxes has a cache item with a matching name in SCREENDATA.
        ActionByUIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ActionByUIDComboBox",
            .Height = 23}
        ActionByUIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
        ActionByUIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        ActionByUIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Action By:"}
        ActionByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ActionPriorityIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "ActionPriorityIDComboBox",
            .Height = 23}
        ActionPriorityIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
        ActionPriorityIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        ActionPriorityIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Priority:"}
        ActionPriorityIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' The View places the Complete button to the right of this picker, in the same row.
        CompletedDateTimeDateTimePicker = New CloudStreet.WinForms.Controls.DateTimePickers.DateTimePicker With {
            .Name = "CompletedDateTimeDateTimePicker",
            .Height = 23}
        CompletedDateTimeDateTimePicker.ControlPermissions.SecurityGroup = "Contact Log"
        CompletedDateTimeDateTimePicker.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        CompletedDateTimeDateTimePicker_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Completed:"}
        CompletedDateTimeDateTimePicker_Label.ControlPermissions.SecurityGroup = "Contact Log"

        ' Completed By is the last row of the form. Like every control here, it and its label use
        ' the "Contact Log" group.
        CompletedByUIDComboBox = New CloudStreet.WinForms.Controls.ComboBoxes.ComboBox With {
            .Name = "CompletedByUIDComboBox",
            .Height = 23}
        CompletedByUIDComboBox.ControlPermissions.SecurityGroup = "Contact Log"
        CompletedByUIDComboBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        CompletedByUIDComboBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Completed By:"}
        CompletedByUIDComboBox_Label.ControlPermissions.SecurityGroup = "Contact Log"

    End Sub
End Class
End Namespace
