Namespace Contact.Editor

    Public Class Controller

        ''' <summary>
        ''' Hooks each button and data control in the configuration's Fields to the BusinessLogic
        ''' handler of the same name, so both Fields and BusinessLogic must already exist on the
        ''' configuration when a Controller is built; the Controller keeps no reference and never
        ''' removes these handlers.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                ' Delete, Save and Close go to the screen-level handlers; the lines below route
                ' each edit of a data control to a handler of its own.
                AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                'Controls
                AddHandler .Fields.TitleIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TitleIDComboBox_SelectedValueChanged
                ' Text boxes report edits through TextChanged, the title combo through
                ' SelectedValueChanged and the check boxes through ToggleStateChanged, so a new
                ' control needs both a line here and a matching handler on BusinessLogic.
                AddHandler .Fields.FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.FirstNameTextBox_TextChanged
                AddHandler .Fields.LastNameTextBox.TextChanged, AddressOf .BusinessLogic.LastNameTextBox_TextChanged
                AddHandler .Fields.PositionTextBox.TextChanged, AddressOf .BusinessLogic.PositionTextBox_TextChanged
                AddHandler .Fields.DepartmentTextBox.TextChanged, AddressOf .BusinessLogic.DepartmentTextBox_TextChanged
                AddHandler .Fields.OfficePhoneTextBox.TextChanged, AddressOf .BusinessLogic.OfficePhoneTextBox_TextChanged
                AddHandler .Fields.MobilePhoneTextBox.TextChanged, AddressOf .BusinessLogic.MobilePhoneTextBox_TextChanged
                AddHandler .Fields.HomePhoneTextBox.TextChanged, AddressOf .BusinessLogic.HomePhoneTextBox_TextChanged
                AddHandler .Fields.FaxNoTextBox.TextChanged, AddressOf .BusinessLogic.FaxNoTextBox_TextChanged
                AddHandler .Fields.EmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.EmailAddressTextBox_TextChanged
                AddHandler .Fields.NotesTextBox.TextChanged, AddressOf .BusinessLogic.NotesTextBox_TextChanged
                AddHandler .Fields.IsActiveCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsActiveCheckBox_ToggleStateChanged
                AddHandler .Fields.IsInstallationContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInstallationContactCheckBox_ToggleStateChanged
                AddHandler .Fields.IsInvoiceContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsInvoiceContactCheckBox_ToggleStateChanged
                AddHandler .Fields.IsKeyContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsKeyContactCheckBox_ToggleStateChanged
                AddHandler .Fields.IsSalesContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSalesContactCheckBox_ToggleStateChanged
                AddHandler .Fields.IsTechnicalContactCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsTechnicalContactCheckBox_ToggleStateChanged
            End With
        End Sub

    End Class

End Namespace
