Imports CloudStreet.WinForms.Interfaces

Namespace EventLog.Editor
''' <summary>
''' Holds the controls of one run of a scheduled job: its job, status, times, schedule and error, read-only, and its notes, which can be saved.
''' </summary>
Public Class Fields
    Implements IFields

    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The title and subtitle labels implement IFields, so the base screen can reach them through
    ''' that interface. The user info label does not.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As CloudStreet.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As CloudStreet.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' A fixed screen ID, held as a nullable Integer.
    ''' </summary>
    Public Property [AppScreenID] As Integer? = 1046

    ''' <summary>
    ''' These are the dialog's only two buttons. Configuration.ShowScreen makes them the form's
    ''' Accept and Cancel buttons.
    ''' </summary>
    Public Property MainSaveButton As CloudStreet.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As CloudStreet.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' This is not a control but the event being shown, set from SpawnParameters on first load.
    ''' Nothing means no event is loaded, which Main_PreSave turns into a refusal to save.
    ''' </summary>
    Public Property EventLogID As Integer? = Nothing

    ''' <summary>
    ''' Each field below is a label and text box pair, and ApplyInitialPermissions applies the
    ''' permissions of both halves.
    ''' </summary>
    Public Property JobNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property JobNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property EventStatusNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property EventStatusNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property EventTypeNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property EventTypeNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property StartDateTimeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property StartDateTimeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property EndDateTimeTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property EndDateTimeTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ScheduleNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ScheduleNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property SchedulerNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property SchedulerNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property RequestedByNameTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property RequestedByNameTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property ParameterTextTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property ParameterTextTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property JobErrorMessageTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property JobErrorMessageTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property NotesTextBox_Label As CloudStreet.WinForms.Controls.Labels.Label
    Public Property NotesTextBox As CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The caption "Event" matches the ScreenTitle set in Configuration.Initialise.
        HeaderPanelTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(14),
            .ForeColor = Color.White,
            .Caption = "Event"}

        ' No caption is given to the subtitle here.
        HeaderPanelSubTitleLabel = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Font = CloudStreet.WinForms.Helpers.StyleHelper.GetFont(12),
            .ForeColor = Color.Yellow}

        ' The button starts as "&Close", and the ampersand gives it the Alt+C mnemonic.
        ' BusinessLogic renames it "&Cancel" while the notes are dirty. No security group or
        ' design permission is set for it, and ApplyInitialPermissions skips it.
        MainCancelButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Close"}

        ' No design permission type is set for Save. Its Enabled or Disabled state comes from the
        ' modal type that Main_RefreshControlPermissions sets.
        MainSaveButton = New CloudStreet.WinForms.Controls.Buttons.Button With {
            .IsDataAction = True,
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Save"}
        ' Every control on this screen is placed in the "System" security group.
        MainSaveButton.ControlPermissions.SecurityGroup = "System"

        ' This is a single-line box for a short value, filled from the JOBNAME column in
        ' RefreshControls.
        JobNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "JobNameTextBox",
            .Height = 23}
        JobNameTextBox.ControlPermissions.SecurityGroup = "System"
        ' It is ReadOnly at design level. ApplyInitialPermissions applies that and nothing in
        ' these files changes it, so the job name is display-only.
        JobNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        JobNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Job:"}
        JobNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' The status and event type boxes hold names, filled from EVENTSTATUSNAME and
        ' EVENTTYPENAME.
        EventStatusNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "EventStatusNameTextBox",
            .Height = 23}
        EventStatusNameTextBox.ControlPermissions.SecurityGroup = "System"
        EventStatusNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        EventStatusNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Status:"}
        EventStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        EventTypeNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "EventTypeNameTextBox",
            .Height = 23}
        EventTypeNameTextBox.ControlPermissions.SecurityGroup = "System"
        EventTypeNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        EventTypeNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Event Type:"}
        EventTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' The start and end times are plain text boxes, not date controls. RefreshControls writes
        ' them as formatted text, so nothing here parses a date back.
        StartDateTimeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "StartDateTimeTextBox",
            .Height = 23}
        StartDateTimeTextBox.ControlPermissions.SecurityGroup = "System"
        StartDateTimeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        StartDateTimeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Started:"}
        StartDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "System"

        EndDateTimeTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "EndDateTimeTextBox",
            .Height = 23}
        EndDateTimeTextBox.ControlPermissions.SecurityGroup = "System"
        ' The end time is ReadOnly too, and an event with no end date gets Nothing from
        ' RefreshControls.
        EndDateTimeTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        EndDateTimeTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Ended:"}
        EndDateTimeTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' Schedule and scheduler are separate fields, read from SCHEDULENAME and SCHEDULERNAME.
        ScheduleNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ScheduleNameTextBox",
            .Height = 23}
        ScheduleNameTextBox.ControlPermissions.SecurityGroup = "System"
        ScheduleNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ScheduleNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Schedule:"}
        ScheduleNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        SchedulerNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "SchedulerNameTextBox",
            .Height = 23}
        SchedulerNameTextBox.ControlPermissions.SecurityGroup = "System"
        SchedulerNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        SchedulerNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Scheduler:"}
        SchedulerNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' This box is filled from REQUESTEDBYNAME and, like the fields above it, is ReadOnly by
        ' design.
        RequestedByNameTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "RequestedByNameTextBox",
            .Height = 23}
        RequestedByNameTextBox.ControlPermissions.SecurityGroup = "System"
        RequestedByNameTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        RequestedByNameTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Requested By:"}
        RequestedByNameTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' IsMultiLine lets the parameter text run over several lines while staying ReadOnly.
        ParameterTextTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "ParameterTextTextBox",
            .Height = 23,
            .IsMultiLine = True}
        ParameterTextTextBox.ControlPermissions.SecurityGroup = "System"
        ParameterTextTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        ParameterTextTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Parameters:"}
        ParameterTextTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' The job's error message is multi-line and ReadOnly as well, so it can be read but not
        ' edited.
        JobErrorMessageTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "JobErrorMessageTextBox",
            .Height = 23,
            .IsMultiLine = True}
        JobErrorMessageTextBox.ControlPermissions.SecurityGroup = "System"
        JobErrorMessageTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.ReadOnly

        JobErrorMessageTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Error Message:"}
        JobErrorMessageTextBox_Label.ControlPermissions.SecurityGroup = "System"

        ' This is the only editable field, multi-line and capped at 4000 characters. The
        ' Controller wires its TextChanged to BusinessLogic, which marks the dialog dirty.
        NotesTextBox = New CloudStreet.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
            .Name = "NotesTextBox",
            .Height = 23,
            .MaxLength = 4000,
            .IsMultiLine = True}
        NotesTextBox.ControlPermissions.SecurityGroup = "System"
        ' It is Enabled at design level, unlike the ten ReadOnly boxes above, but whether Save
        ' follows still depends on IsDirty.
        NotesTextBox.ControlPermissions.DesignPermissionType = CloudStreet.WinForms.Security.PermissionType.Enabled

        ' Its label follows the same System group rule as every other label.
        NotesTextBox_Label = New CloudStreet.WinForms.Controls.Labels.Label With {
            .Caption = "Notes:"}
        NotesTextBox_Label.ControlPermissions.SecurityGroup = "System"

    End Sub
End Class
End Namespace
