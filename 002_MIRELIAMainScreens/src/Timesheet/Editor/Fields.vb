' Builds the controls for a timesheet entry screen and exposes them as properties. It also holds
' nullable value slots for the timesheet's times, hours and ids. The constructor creates every
' control up front, styles the header labels and sets captions, sizes and required flags. It tags
' the inputs, their labels and the Save, Delete and selector buttons with the "Timesheets"
' security group, so the permission settings on each control are grouped under one name. Nothing
' is created lazily, so the constructor runs before any control property is read, while the value
' properties stay Nothing until other code assigns them.
Imports CloudStreet.WinForms
Imports CloudStreet.WinForms.Controls.Base
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Labels
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.TimePickers
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports CloudStreet.WinForms.Security
Imports MIRELIA.Common

Namespace Timesheet.Editor
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Holds the configuration passed to the constructor for the life of the instance; it is
        ''' assigned once and cannot be replaced.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label
        Public Property AppScreenID As Integer? = 1041
        Public Property [MainSaveButton] As Button
        Public Property [MainCancelButton] As Button
        Public Property [MainDeleteButton] As Button
        ''' <summary>
        ''' These value properties start as Nothing; the constructor
        ''' leaves them untouched.
        ''' </summary>
        Public Property [TimeIn] As Date? = Nothing
        Public Property [TimeOut] As Date? = Nothing
        Public Property [TimesheetID] As Integer? = Nothing
        Public Property [TravelHours] As Decimal? = Nothing
        Public Property [WorkHours] As Decimal? = Nothing

        ' Header Controls
        Public Property ClientIDSelector_Label As Label
        Public Property [ClientIDSelector] As NonMaskedTextBox
        Public Property ClientIDSelector_Button As Button

        ''' <summary>
        ''' Holds the client id as a number, apart from the text shown in ClientIDSelector; the
        ''' constructor never sets it, so it starts as Nothing.
        ''' </summary>
        Public Property [ClientID] As Integer?
        Public Property TimeInTimeTimePicker_Label As Label
        Public Property [TimeInTimeTimePicker] As TimePicker
        Public Property TimeOutTimeTimePicker_Label As Label
        Public Property [TimeOutTimeTimePicker] As TimePicker
        Public Property TimesheetDateDatePicker_Label As Label
        Public Property [TimesheetDateDatePicker] As DatePicker
        Public Property TravelHoursTimeTimePicker_Label As Label
        Public Property [TravelHoursTimeTimePicker] As TimePicker
        Public Property WorkHoursTimeTimePicker_Label As Label
        Public Property [WorkHoursTimeTimePicker] As TimePicker
        Public Property [MachineIDComboBox_Label] As Label
        Public Property [MachineIDComboBox] As ComboBox
        Public Property [JobIDComboBox_Label] As Label
        Public Property [JobIDComboBox] As ComboBox
        Public Property [EngineerUIDComboBox_Label] As Label
        Public Property [EngineerUIDComboBox] As ComboBox

        ''' <summary>
        ''' Each control is created before its ControlPermissions is touched, because those lines go
        ''' through the new instance; the order between different controls does not matter.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            _cfg = configuration

            ' Info Labels
            Me.HeaderPanelTitleLabel = New Label() With {
                    .Font = StyleHelper.GetFont(14, False, False),
                    .ForeColor = Color.White,
                    .Caption = "Timesheet Entry"
            }

            ' No caption is set here, so the subtitle is blank until a caller assigns one.
            Me.HeaderPanelSubTitleLabel = New Label() With {
                    .Font = StyleHelper.GetFont(12, False, False),
                    .ForeColor = Color.Yellow
            }

            ' Unlike Save and Delete, Close gets no IsDataAction flag and no security group, so it
            ' stays outside the Timesheets permission group; it is also the only main button given
            ' a Name.
            Me.MainCancelButton = New Button() With {
                    .Name = "CancelButton",
                    .Caption = "&Close"
            }
            ' All three main buttons share a height of 29 and are kept out of the default tab
            ' order, so tabbing moves through the inputs rather than the action buttons.
            Me.MainCancelButton.Height = 29
            Me.MainCancelButton.DefaultTabStop = False

            ' Save and Delete are flagged as data actions and placed in the Timesheets group,
            ' matching the inputs they act on.
            Me.MainSaveButton = New Button() With {
                    .IsDataAction = True,
                    .Caption = "&Save"}
            Me.MainSaveButton.Height = 29
            Me.MainSaveButton.DefaultTabStop = False
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "Timesheets"

            Me.MainDeleteButton = New Button() With {
                    .IsDataAction = True,
                    .Caption = "&Delete"}
            Me.MainDeleteButton.Height = 29
            Me.MainDeleteButton.DefaultTabStop = False
            Me.MainDeleteButton.ControlPermissions.SecurityGroup = "Timesheets"

            ' Header
            Me.ClientIDSelector_Button = New Button() With {.Caption = ">>", .IsDataAction = True}
            Me.ClientIDSelector_Button.ControlPermissions.SecurityGroup = "Timesheets"

            ' Marked required; the matching label's trailing "*" follows the same convention used
            ' by every required input below.
            Me.ClientIDSelector = New NonMaskedTextBox() With {.IsRequired = True, .Name = "ClientIDSelector"}
            Me.ClientIDSelector.ControlPermissions.SecurityGroup = "Timesheets"
            ' The client selector is the only input given the ReadOnly permission type; every
            ' other input uses Enabled.
            Me.ClientIDSelector.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            Me.ClientIDSelector_Label = New Label() With {.Caption = "Client: *"}

            Me.ClientIDSelector_Label.ControlPermissions.SecurityGroup = "Timesheets"

            ' The "HH:mm" format shows a 24-hour clock, so half past two in the afternoon reads
            ' 14:30 rather than 2:30 PM; the height of 23 matches the date picker and combo boxes.
            Me.TimeInTimeTimePicker = New TimePicker() With {.Name = "TimeInTimeTimePicker", .IsRequired = True, .FormatString = "HH:mm", .Height = 23}
            Me.TimeInTimeTimePicker.ControlPermissions.SecurityGroup = "Timesheets"
            Me.TimeInTimeTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Me.TimeInTimeTimePicker_Label = New Label() With {.Caption = "Time In: *"}
            Me.TimeInTimeTimePicker_Label.ControlPermissions.SecurityGroup = "Timesheets"

            Me.TimeOutTimeTimePicker = New TimePicker() With {.Name = "TimeOutTimeTimePicker", .IsRequired = True, .FormatString = "HH:mm", .Height = 23}
            Me.TimeOutTimeTimePicker.ControlPermissions.SecurityGroup = "Timesheets"
            Me.TimeOutTimeTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Me.TimeOutTimeTimePicker_Label = New Label() With {.Caption = "Time Out: *"}
            Me.TimeOutTimeTimePicker_Label.ControlPermissions.SecurityGroup = "Timesheets"

            ' CDate parses these strings by the current culture, but with day and month both 01
            ' they give 1 January under either day-first or month-first order; the display format
            ' puts the day before the month.
            Me.TimesheetDateDatePicker = New DatePicker() With {
                    .Name = "TimesheetDateDatePicker",
                    .IsRequired = True,
                    .MinValue = CDate("01/01/1900"),
                    .MaxValue = CDate("01/01/2050"),
                    .FormatString = "dd/MM/yyyy",
                    .Height = 23
            }

            Me.TimesheetDateDatePicker.ControlPermissions.SecurityGroup = "Timesheets"
            Me.TimesheetDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Me.TimesheetDateDatePicker_Label = New Label() With {.Caption = "Date: *"}
            Me.TimesheetDateDatePicker_Label.ControlPermissions.SecurityGroup = "Timesheets"

            ' Travel and work durations use the same TimePicker and "HH:mm" format as the clock
            ' times, so a span of one and a half hours is entered as 01:30.
            Me.TravelHoursTimeTimePicker = New TimePicker() With {.Name = "TravelHoursTimeTimePicker", .IsRequired = True, .FormatString = "HH:mm", .Height = 23}
            Me.TravelHoursTimeTimePicker.ControlPermissions.SecurityGroup = "Timesheets"
            Me.TravelHoursTimeTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Me.TravelHoursTimeTimePicker_Label = New Label() With {.Caption = "Travel Time: *"}
            Me.TravelHoursTimeTimePicker_Label.ControlPermissions.SecurityGroup = "Timesheets"

            Me.WorkHoursTimeTimePicker = New TimePicker() With {.Name = "WorkHoursTimeTimePicker", .IsRequired = True, .FormatString = "HH:mm", .Height = 23}
            Me.WorkHoursTimeTimePicker.ControlPermissions.SecurityGroup = "Timesheets"
            Me.WorkHoursTimeTimePicker.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Me.WorkHoursTimeTimePicker_Label = New Label() With {.Caption = "Work Time: *"}
            Me.WorkHoursTimeTimePicker_Label.ControlPermissions.SecurityGroup = "Timesheets"

            ' The constructor adds no items to any of the three combo boxes, so their lists are
            ' empty until filled elsewhere, and a required combo has nothing to pick until then.
            Me.MachineIDComboBox = New ComboBox() With {.Name = "MachineIDComboBox", .IsRequired = True, .Height = 23}
            Me.MachineIDComboBox.ControlPermissions.SecurityGroup = "Timesheets"
            Me.MachineIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Me.MachineIDComboBox_Label = New Label() With {.Caption = "Machine: *"}
            Me.MachineIDComboBox_Label.ControlPermissions.SecurityGroup = "Timesheets"

            Me.JobIDComboBox = New ComboBox() With {.Name = "JobIDComboBox", .IsRequired = True, .Height = 23}
            Me.JobIDComboBox.ControlPermissions.SecurityGroup = "Timesheets"
            Me.JobIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            Me.JobIDComboBox_Label = New Label() With {.Caption = "Service Call No.: *"}
            Me.JobIDComboBox_Label.ControlPermissions.SecurityGroup = "Timesheets"

            Me.EngineerUIDComboBox = New ComboBox() With {.Name = "EngineerUIDComboBox", .IsRequired = True, .Height = 23}
            Me.EngineerUIDComboBox.ControlPermissions.SecurityGroup = "Timesheets"
            Me.EngineerUIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Enabled
            ' Each label in this block shares its input's security group, so a label and its input
            ' fall under the same permission group.
            Me.EngineerUIDComboBox_Label = New Label() With {.Caption = "Engineer: *"}
            Me.EngineerUIDComboBox_Label.ControlPermissions.SecurityGroup = "Timesheets"

        End Sub

    End Class
End Namespace
