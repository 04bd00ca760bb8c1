' Wires the Issue Details screen's buttons, issue action grid and four edited fields to handlers
' on the screen's BusinessLogic object, once, when the Controller is constructed. The
' Configuration passed in must already hold both Fields and BusinessLogic, because every
' AddHandler reads them. Configuration.Initialise creates those two before the Controller, and
' only creates a Controller when none exists, so each handler is attached once per Configuration.
Option Explicit On

Imports CloudStreet.WinForms.Controls.Grids
Imports Grid = CloudStreet.WinForms.Controls.Grids.Grid
Imports ContentState = CloudStreet.WinForms.Constants.ContentState

Imports CloudStreet.WinForms.Controls.Buttons
Imports CloudStreet.WinForms.Controls.CheckBoxes
Imports CloudStreet.WinForms.Controls.ComboBoxes
Imports CloudStreet.WinForms.Controls.TextBoxes
Imports CloudStreet.WinForms.Controls.DateTimePickers

Imports Module_Cache = MIRELIA.Main.Modules.Cache

Namespace Issue.Details
Public Class Controller

  Public Sub New(ByVal config As Configuration)

    'CONFIGURES THE SCREENS EVENTHANDLERS
    With config
      ' The toolbar and Save and Cancel buttons all go to click handlers on the same BusinessLogic
      ' instance, so state kept there is shared across them.
      AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
      AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      AddHandler .Fields.AddIssueButton.Click, AddressOf .BusinessLogic.ADDISSUEBUTTON_Click
      AddHandler .Fields.CloseIssueButton.Click, AddressOf .BusinessLogic.CloseIssueButton_Click
      AddHandler .Fields.Main_AddIssueActionButton.Click, AddressOf .BusinessLogic.MAIN_ADDISSUEACTIONBUTTON_Click


      'GRID SPECIFIC EVENT HANDLERS 

      'MAIN GRID

      AddHandler .Fields.IssueActionGrid.ButtonClick, AddressOf .BusinessLogic.IssueActionGrid_ButtonClick
      ' A double-click on a grid row and a button inside the grid are routed separately, so each
      ' can open or act on an issue action in its own way.
      AddHandler .Fields.IssueActionGrid.RowDoubleClick, AddressOf .BusinessLogic.IssueActionGrid_RowDoubleClick


        ' Priority, due date, details and title changes are the only field edits routed here.
        ' Other displayed fields get no change handler from this class.
        AddHandler .Fields.ActionPriorityIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ActionPriorityIDComboBox_SelectedValueChanged
        AddHandler .Fields.DueDateDatePicker.ValueChanged, AddressOf .BusinessLogic.DueDateDatePicker_ValueChanged
        AddHandler .Fields.IssueDetailsTextBox.TextChanged, AddressOf .BusinessLogic.IssueDetailsTextBox_TextChanged
        AddHandler .Fields.IssueTitleTextBox.TextChanged, AddressOf .BusinessLogic.IssueTitleTextBox_TextChanged
                    
    End With

  End Sub

End Class
End Namespace
