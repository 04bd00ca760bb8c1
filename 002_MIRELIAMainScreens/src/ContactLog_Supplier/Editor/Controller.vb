Namespace ContactLog_Supplier.Editor

    ''' <summary>
    ''' Connects the Fields controls' events to BusinessLogic handlers. It keeps no state, and all
    ''' of its work is done in the constructor.
    ''' </summary>
    Public Class Controller

        'Constructor
        Public Sub New(config As Configuration)
            ' Relies on config.Fields and config.BusinessLogic already existing, which is why
            ' Configuration creates them before the Controller.
            With config
                ' Each handler is attached once per Controller instance.
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                ' Each new Controller adds another full set of handlers, so one click would run a
                ' handler more than once. Configuration therefore builds only one.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_CompleteContactLogButton.Click, AddressOf .BusinessLogic.Main_CompleteContactLogButton_Click

                'Controls
                AddHandler .Fields.ContactIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContactIDComboBox_SelectedValueChanged
                ' Text boxes report through TextChanged and combo boxes through
                ' SelectedValueChanged. Each control maps to a handler named after it.
                AddHandler .Fields.SubjectTextBox.TextChanged, AddressOf .BusinessLogic.SubjectTextBox_TextChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.ActionDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ActionDateDatePicker_ValueChanged
                ' Each date picker is wired to two events, ValueChanged and Validated, both
                ' handled by BusinessLogic.
                AddHandler .Fields.ActionDateDatePicker.Validated, AddressOf .BusinessLogic.ActionDateDatePicker_Validated
                AddHandler .Fields.ActionByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionByUIDComboBox_SelectedValueChanged
                AddHandler .Fields.ActionPriorityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionPriorityIDComboBox_SelectedValueChanged
                AddHandler .Fields.CompletedDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.CompletedDateTimeDateTimePicker_ValueChanged
                AddHandler .Fields.CompletedDateTimeDateTimePicker.Validated, AddressOf .BusinessLogic.CompletedDateTimeDateTimePicker_Validated
                ' The client name has no handler here. Its loading is called directly by
                ' DataBinder.
                AddHandler .Fields.CompletedByUIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CompletedByUIDComboBox_SelectedValueChanged
            End With

        End Sub

    End Class

End Namespace
