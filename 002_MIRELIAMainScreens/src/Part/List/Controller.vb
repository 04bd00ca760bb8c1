' Connects the Parts list controls to handlers on the configuration's BusinessLogic instance,
' once, when the Controller is constructed. Clicks, grid button and double-click events, filter
' value changes and the filter panel buttons each go to a matching handler. Enter in a filter runs
' the same handler as the filter button.
Option Explicit On
Option Infer Off
Option Strict On

Namespace Part.List

  Public Class Controller

    'This is how we wire-up the butons to the Action when the use clicks the item in the form.
    Sub New(config As Configuration)
      ' config.Fields and config.BusinessLogic must exist before this runs;
      ' Configuration.Initialise creates both first.
      With config
        'Filter Panel
        AddHandler .Fields.AddPartButton.Click, AddressOf .BusinessLogic.ADDPARTBUTTON_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.OrderTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OrderTypeIDFilterComboBox_SelectedValueChanged
        ' Enter in the order type, client, machine range or search filters runs the filter
        ' button's handler; the active checkbox has no Enter binding.
        AddHandler .Fields.OrderTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
        ' The selector's button has its own handler, separate from the TextChanged handler for
        ' typing into the selector.
        AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
        AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.MachineRangeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineRangeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.MachineRangeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveFilterCheckBox_ToggleStateChanged

      End With
    End Sub
  End Class
End Namespace
