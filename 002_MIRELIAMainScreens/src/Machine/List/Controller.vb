' Hooks the screen's buttons, grid events and filter inputs up to handler methods on the
' configuration's business logic object. It holds no state of its own, so the configuration's
' Fields and BusinessLogic must both exist before it is constructed.
Namespace Machine.List

Public Class Controller

   Public Sub New(ByVal config As Configuration)

      With config
         ' All handlers belong to the single BusinessLogic instance held by the configuration, so
         ' its handlers share that object's state.
         AddHandler .Fields.AddSalesOrderButton.Click, AddressOf .BusinessLogic.ADDSALESORDERBUTTON_Click

         AddHandler .Fields.ExportMachineReportButton.Click, AddressOf .BusinessLogic.ExportMachineReportButton_Click
         AddHandler .Fields.ExportMachineExportReportButton.Click, AddressOf .BusinessLogic.ExportMachineExportReportButton_Click

         AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
         AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

         AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
         AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
         AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
         AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

         ' Text edits in each filter input go to that input's own handler.
         AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
         AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click

         ' Pressing Enter in any of the three filter inputs runs the same handler as the filter
         ' button, so a search can start from the keyboard.
         AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

         AddHandler .Fields.OrderNoFilterTextBox.TextChanged, AddressOf .BusinessLogic.OrderNoFilterTextBox_TextChanged
         AddHandler .Fields.OrderNoFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

         AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
         AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With

   End Sub

End Class

End Namespace
