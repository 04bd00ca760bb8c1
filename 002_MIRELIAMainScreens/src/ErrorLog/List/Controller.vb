Option Explicit On
Option Infer Off
Option Strict On

Namespace ErrorLog.List

  ''' <summary>
  ''' Connects the list's buttons, grid and filters to BusinessLogic handlers. Fields and
  ''' BusinessLogic must already exist when this is constructed.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' The constructor reads config.Fields and config.BusinessLogic at once, so both must already
    ''' exist. Configuration builds a single Controller, so each handler is attached once. Pressing
    ''' Enter in the error type combo box runs the same handler as the Filter button.
    ''' </summary>
    Sub New(config As Configuration)
      With config
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.ErrorTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ErrorTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ErrorTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

        AddHandler .Fields.FromDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.FromDateFilterDatePicker_ValueChanged

        AddHandler .Fields.ToDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.ToDateFilterDatePicker_ValueChanged
      End With
    End Sub
  End Class
End Namespace
