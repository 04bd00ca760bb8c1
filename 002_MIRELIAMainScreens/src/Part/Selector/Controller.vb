Namespace Part.Selector
Public Class Controller

#Region "Constructors"
  Public Sub New(config As Configuration)
    MyBase.New()

    With config
      ' Both events must reach the same handler so that a search happens whether the user tabs
      ' away or presses Enter.
      AddHandler .Fields.SearchTextBox.Validated, AddressOf .BusinessLogic.SearchTextBox_Validated
      AddHandler .Fields.SearchTextBox.EnterKeyPressed, AddressOf .BusinessLogic.SearchTextBox_Validated

      'Grid non-menu events
      AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
      AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

      AddHandler .Fields.MainClearButton.Click, AddressOf .BusinessLogic.ClearButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

    End With
  End Sub

#End Region

End Class
End Namespace
