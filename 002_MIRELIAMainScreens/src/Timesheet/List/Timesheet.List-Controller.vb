' Connects the timesheet list screen's controls to handler methods on the business logic object
' held by the given configuration; the class keeps no state, and its constructor only subscribes
' events. The configuration must already have created its Fields and BusinessLogic, because every
' subscription reads both, and Configuration.Initialise builds them before the Controller. Each
' filter input has a change handler, and some also have a Leave handler.
Imports MIRELIA.Main.Screens.Timesheet.List.Fields
Imports MIRELIA.Common.Structures.Cache

Namespace Timesheet.List
Public Class Controller

    ''' <summary>
    ''' Configuration.Initialise creates a Controller only while its own reference is still Nothing.
    ''' This matters because a second instance would add every handler again, and each event would
    ''' then run its handler twice.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)

        With config

            ' Add Timesheet Button
            AddHandler .Fields.AddTimesheetButton.Click, AddressOf .BusinessLogic.ADDTIMESHEETBUTTON_Click


            ' GRID
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
            AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
            ' Pressing Enter in the client selector calls FilterButton_Click, the handler attached
            ' to the filter button above. Every filter control below does the same, so pressing
            ' Enter applies the filters exactly as a click would.
            AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.MachineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.MachineIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.JobNumberFilterTextBox.TextChanged, AddressOf .BusinessLogic.JobNumberFilterTextBox_TextChanged
            ' Only the job number and the two date pickers get a Leave handler; the client
            ' selector and the combo boxes do not.
            AddHandler .Fields.JobNumberFilterTextBox.Leave, AddressOf .BusinessLogic.JobNumberFilterTextBox_Leave
            AddHandler .Fields.JobNumberFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.EngineerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EngineerUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.EngineerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.FromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDateFilterDatePicker_ValueChanged
            AddHandler .Fields.FromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.FromDateFilterDatePicker_Leave
            AddHandler .Fields.FromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            AddHandler .Fields.ToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ToDateFilterDatePicker_ValueChanged
            AddHandler .Fields.ToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ToDateFilterDatePicker_Leave
            AddHandler .Fields.ToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        End With

    End Sub

End Class
End Namespace
