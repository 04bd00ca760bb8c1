' Connects the editor's control events to their BusinessLogic handlers in one place. Text boxes
' report TextChanged, check boxes ToggleStateChanged, combo boxes SelectedValueChanged, and the
' three buttons Click. The controller keeps no state after construction.
Namespace DBUser.Editor
    Public Class Controller

#Region "Constructor" ' [Custom Events (Programmatic)]
        ''' <summary>
        ''' Handlers are added here and never removed. Each new Controller over the same Fields
        ''' would add another set, and Configuration.Initialise creates only one.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.DisplayNameTextBox.TextChanged, AddressOf .BusinessLogic.DisplayNameTextBox_TextChanged
                AddHandler .Fields.EmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                AddHandler .Fields.IsEngineerCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsEngineerCheckBox_ToggleStateChanged
                AddHandler .Fields.IsRelationshipContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsRelationshipContactCheckBox_ToggleStateChanged
                AddHandler .Fields.OfficePhoneTextBox.TextChanged, AddressOf .BusinessLogic.OfficePhoneTextBox_TextChanged
                AddHandler .Fields.RegionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.RegionIDComboBox_SelectedValueChanged
                AddHandler .Fields.UserInitialsTextBox.TextChanged, AddressOf .BusinessLogic.UserInitialsTextBox_TextChanged
                AddHandler .Fields.UserNameTextBox.TextChanged, AddressOf .BusinessLogic.UserNameTextBox_TextChanged
                AddHandler .Fields.UserRoleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.UserRoleIDComboBox_SelectedValueChanged
            End With 'config
        End Sub 'New
#End Region 'Constructor' [Custom Events (Programmatic)]
    End Class 'Controller
End Namespace 'MIRELIA.Main.Screens.DBUser.Editor
