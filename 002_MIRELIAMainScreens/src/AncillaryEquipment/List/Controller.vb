Option Explicit On
Option Infer Off
Option Strict On

Namespace AncillaryEquipment.List

  ''' <summary>
  ''' Connects filter panel and grid events to BusinessLogic handlers. Fields and BusinessLogic must
  ''' already exist when this is constructed.
  ''' </summary>
  Public Class Controller

    'This is how we wire-up the butons to the Action when the use clicks the item in the form.
    Sub New(config As Configuration)
      ' Each AddHandler adds a delegate; building another Controller over the same configuration
      ' would add every handler again, so each event would run its handler twice.
      With config
        'Filter Panel
        AddHandler .Fields.AddSalesOrderButton.Click, AddressOf .BusinessLogic.ADDSALESORDERBUTTON_Click
        ' These two, with the Add Sales Order button just above, are controls of the grid tab; the
        ' rest are in the filter panel.
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

        ' Collapse sits in the expanded filter column and Expand in the collapsed strip, so each
        ' handler is reached from a different column of the view.
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        ' The client selector's text and the ">>" button beside it have separate handlers.
        AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
        AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
        ' Pressing Enter in any filter field runs the same handler as the Filter button.
        AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        ' Each combo box reports selection changes to its own handler; what that handler reloads
        ' or clears is decided in BusinessLogic.
        AddHandler .Fields.MachineRangeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineRangeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.MachineRangeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.MachineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.MachineIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        ' Both date pickers get a ValueChanged handler and a separate Leave handler, so a value
        ' can be acted on as it changes and again when focus leaves.
        AddHandler .Fields.FromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDateFilterDatePicker_ValueChanged
        AddHandler .Fields.FromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.FromDateFilterDatePicker_Leave
        AddHandler .Fields.FromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.ToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ToDateFilterDatePicker_ValueChanged
        AddHandler .Fields.ToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ToDateFilterDatePicker_Leave
        AddHandler .Fields.ToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        ' The search box reacts on every keystroke through TextChanged.
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

      End With
    End Sub
  End Class
End Namespace
