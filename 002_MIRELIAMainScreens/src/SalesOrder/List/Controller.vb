' Connects the order list controls to their handlers in a single pass when the screen
' configuration is set up. The constructor reads Fields and BusinessLogic from the configuration,
' so both must already exist when it runs, and it keeps no state of its own. Each event it wires
' goes to a BusinessLogic method. The Filter button and the Enter key on each filter control share
' FilterButton_Click, so pressing Enter in a filter acts like clicking Filter.
Imports CloudStreet.WinForms.Controls.DateTimePickers
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Namespace SalesOrder.List
    Public Class Controller

        ''' <summary>
        ''' AddHandler adds a new subscription each time this runs, so a second Controller on the
        ''' same fields would fire every handler twice; Configuration.Initialise creates it only
        ''' once.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)

            With config

                ' Click events and shortcut keys...

                AddHandler .Fields.AddSalesOrderButton.Click, AddressOf .BusinessLogic.ADDSALESORDERBUTTON_Click

                'grid row/button clicks
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                ' A double-click on a grid row and a click on a grid button go to separate
                ' handlers.
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                'button - Filter panel -  buttons
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                ' Clear, collapse and expand each have their own handler, separate from the Filter
                ' button.
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                'Main Filter
                AddHandler .Fields.OrderTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OrderTypeIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OrderTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
                ' Client and supplier selectors react both to typed text and to their companion
                ' button, and each of these has its own handler.
                AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
                AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.SupplierIDFilterSelector.TextChanged, AddressOf .BusinessLogic.SupplierIDFilterSelector_TextChanged
                AddHandler .Fields.SupplierIDFilterSelector_Button.Click, AddressOf .BusinessLogic.SupplierIDFilterSelector_Button_Click
                AddHandler .Fields.SupplierIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.MachineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MachineIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.MachineIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.OrderStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OrderStatusIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.OrderStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDateFilterDatePicker_ValueChanged
                ' Each date picker has a Leave handler as well as ValueChanged, so BusinessLogic
                ' can also act when focus moves away from the picker.
                AddHandler .Fields.FromDateFilterDatePicker.Leave, AddressOf .BusinessLogic.FromDateFilterDatePicker_Leave
                AddHandler .Fields.FromDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ToDateFilterDatePicker_ValueChanged
                AddHandler .Fields.ToDateFilterDatePicker.Leave, AddressOf .BusinessLogic.ToDateFilterDatePicker_Leave
                AddHandler .Fields.ToDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

            End With

        End Sub

    End Class
End Namespace
