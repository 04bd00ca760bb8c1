Namespace DBUserRole.List

  ''' <summary>
  ''' Connects filter panel and grid events to BusinessLogic handlers.
  ''' </summary>
  Public Class Controller

    ''' <summary>
    ''' Each handler is bound to the BusinessLogic object the configuration holds at this moment.
    ''' That object must therefore exist before a Controller is built, and building a second
    ''' Controller would attach every handler again.
    ''' </summary>
    Sub New(config As Configuration)
      With config
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

        ' Toggling the checkbox raises Filter_Changed by itself, separately from a click on the
        ' Filter button.
        AddHandler .Fields.IsNotSystemFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.Filter_Changed
      End With
    End Sub
  End Class
End Namespace
