Option Strict On
Option Explicit On

Namespace Job.List
''' <summary>
''' Connects the screen's controls to BusinessLogic handlers. One instance is built per
''' Configuration, so each handler is added once.
''' </summary>
Public Class Controller

  ''' <summary>
  ''' Nothing from config is kept after this runs: the controls hold the delegates to BusinessLogic,
  ''' and that keeps the wiring alive. A second Controller on the same config would add every
  ''' handler again, so each event would run its handler twice.
  ''' </summary>
  Public Sub New(config As Configuration)
    With config
      AddHandler .Fields.AddJobButton.Click, AddressOf .BusinessLogic.ADDJOBBUTTON_Click
      ' Grid button clicks and row double-clicks go to separate handlers.
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

      ' Each event in this constructor gets exactly one handler, so the order of these AddHandler
      ' lines does not change which handler runs or when.
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

      ' FilterButton_Click is also the target of every EnterKeyPressed line below, so changing it
      ' changes both the button and Enter in each filter control.
      AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
      AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
      ' Collapse and expand are separate buttons, each with its own handler.
      AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
      AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

      ' Combo box filters use SelectedValueChanged, so their handler runs only when the chosen
      ' value changes.
      AddHandler .Fields.JobTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobTypeIDFilterComboBox_SelectedValueChanged
      ' Pressing Enter in any filter control runs the same handler as the Filter button.
      AddHandler .Fields.JobTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' The client filter reacts to TextChanged rather than a selected value, so its handler runs
      ' on each edit of the text.
      AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
      ' The client selector handles its button separately from its text changes.
      AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
      AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.MachineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.MachineIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' TextChanged can fire on each keystroke. Leave fires once when focus moves away.
      AddHandler .Fields.JobNumberFilterTextBox.TextChanged, AddressOf .BusinessLogic.JobNumberFilterTextBox_TextChanged
      ' The job number and date filters handle Leave as well as their change events.
      AddHandler .Fields.JobNumberFilterTextBox.Leave, AddressOf .BusinessLogic.JobNumberFilterTextBox_Leave
      AddHandler .Fields.JobNumberFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.JobStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobStatusIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.JobStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.MinEngineerUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MinEngineerUIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.MinEngineerUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.MainRegionIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MainRegionIDFilterComboBox_SelectedValueChanged
      AddHandler .Fields.MainRegionIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      ' Date pickers use ValueChanged for edits and Leave for loss of focus, the same pattern as
      ' the job number box.
      AddHandler .Fields.FromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDateFilterDatePicker_ValueChanged
      AddHandler .Fields.FromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.FromDateFilterDatePicker_Leave
      AddHandler .Fields.FromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      AddHandler .Fields.ToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ToDateFilterDatePicker_ValueChanged
      AddHandler .Fields.ToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ToDateFilterDatePicker_Leave
      ' A new filter control would follow the same pattern: a change handler plus an
      ' EnterKeyPressed line pointing to FilterButton_Click.
      AddHandler .Fields.ToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

    End With
  End Sub

End Class
End Namespace
