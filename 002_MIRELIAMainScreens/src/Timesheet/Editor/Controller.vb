' Connects the timesheet editor's controls to their handlers. The constructor subscribes each
' button click, selector text change, picker value change and combo selection change to a matching
' method on the screen's BusinessLogic, and the class keeps no state of its own. It must be built
' after Configuration has created Fields and BusinessLogic. Handlers are never removed here, so
' building it twice for the same fields would run each handler twice.
Namespace Timesheet.Editor
    Public Class Controller

        ''' <summary>
        ''' Each handler is bound to the BusinessLogic instance that exists at construction;
        ''' replacing BusinessLogic later would not rewire them.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                'Wire up ui events for this screen.

                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.ClientIDSelector.TextChanged, AddressOf .BusinessLogic.ClientIDSelector_TextChanged
                AddHandler .Fields.ClientIDSelector_Button.Click, AddressOf .BusinessLogic.ClientIDSelectorButton_Click
                ' The time pickers listen to Validated as well as ValueChanged, so leaving the
                ' field runs a second handler after the edit; the date picker below listens only
                ' to ValueChanged.
                AddHandler .Fields.TimeInTimeTimePicker.ValueChanged, AddressOf .BusinessLogic.TimeInTimeTimePicker_ValueChanged
                AddHandler .Fields.TimeInTimeTimePicker.Validated, AddressOf .BusinessLogic.TimeInTimeTimePicker_Validated
                AddHandler .Fields.TimeOutTimeTimePicker.ValueChanged, AddressOf .BusinessLogic.TimeOutTimeTimePicker_ValueChanged
                AddHandler .Fields.TimeOutTimeTimePicker.Validated, AddressOf .BusinessLogic.TimeOutTimeTimePicker_Validated
                AddHandler .Fields.TimesheetDateDatePicker.ValueChanged, AddressOf .BusinessLogic.TimesheetDateDatePicker_ValueChanged
                AddHandler .Fields.TravelHoursTimeTimePicker.ValueChanged, AddressOf .BusinessLogic.TravelHoursTimeTimePicker_ValueChanged
                AddHandler .Fields.TravelHoursTimeTimePicker.Validated, AddressOf .BusinessLogic.TravelHoursTimeTimePicker_Validated
                AddHandler .Fields.WorkHoursTimeTimePicker.ValueChanged, AddressOf .BusinessLogic.WorkHoursTimeTimePicker_ValueChanged
                AddHandler .Fields.WorkHoursTimeTimePicker.Validated, AddressOf .BusinessLogic.WorkHoursTimeTimePicker_Validated
                AddHandler .Fields.MachineIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineIDComboBox_SelectedValueChanged
                AddHandler .Fields.JobIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobIDComboBox_SelectedValueChanged
                AddHandler .Fields.EngineerUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EngineerUIDComboBox_SelectedValueChanged
            End With
        End Sub

    End Class
End Namespace
