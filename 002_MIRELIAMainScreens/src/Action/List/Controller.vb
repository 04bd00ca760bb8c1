' Connects the list screen's buttons, grid events and filter combo to handlers on BusinessLogic,
' all within the constructor. Because of this, Fields and BusinessLogic must already exist on the
' Configuration passed in. Every new Controller adds a further set of handlers, so Configuration
' creates it only once.
Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.Grids
Imports CloudStreet.WinForms.Base

Namespace Action.List
  Public Class Controller

    Public Sub New(ByVal config As Configuration)

      With config

        '===================================  START EDITABLE SECTION ========================================================


        'Bind Button Click Events to handler procedures in Business Logic (Main tab buttons)

        AddHandler .Fields.AddContactLog_ClientButton.Click, AddressOf .BusinessLogic.ADDCONTACTLOG_CLIENTBUTTON_Click
        AddHandler .Fields.AddContactLog_SupplierButton.Click, AddressOf .BusinessLogic.ADDCONTACTLOG_SUPPLIERBUTTON_Click

        'Bind Event for Grid Button and Double-Click events
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

        'FilterPanel

        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        AddHandler .Fields.ActionFilterIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionFilterIDFilterComboBox_SelectedValueChanged
        ' Pressing Enter in the filter combo runs the same handler as the Filter button.
        AddHandler .Fields.ActionFilterIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click


        '=====================================  END EDITABLE SECTION ========================================================

      End With

    End Sub

  End Class
End Namespace
