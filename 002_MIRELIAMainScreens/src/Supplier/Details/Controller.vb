' Wires the supplier details screen's controls to their handlers: the constructor subscribes tab
' changes, save, cancel, delete and add/edit button clicks, grid events and text changes to
' methods on the configuration's BusinessLogic. It reads config.Fields and config.BusinessLogic,
' so both must exist before a Controller is built, which Initialise ensures by creating them
' first. Handlers are added with AddHandler and none are removed here, so each Controller built
' for the same Fields adds another subscription to every event.
Namespace Supplier.Details

  Public Class Controller

    ' NO TimeStampLabel
    ' NO RefreshTimer

    Sub New(config As Configuration)
      With config
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click        ' Button on screen to save changes to DB
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.ContactSaveButton.Click, AddressOf .BusinessLogic.ContactSaveButton_Click        ' Button on screen to save changes to DB
        ' Both cancel buttons share one CancelButton_Click handler, while the Main and Contact
        ' tabs each have their own save handler.
        AddHandler .Fields.ContactCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.DeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.AddSupplierButton.Click, AddressOf .BusinessLogic.ADDSUPPLIERBUTTON_Click
        AddHandler .Fields.Main_EditMainAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITMAINADDRESSBUTTON_Click
        AddHandler .Fields.Main_EditInvoiceAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITINVOICEADDRESSBUTTON_Click
        AddHandler .Fields.Contact_AddContactButton.Click, AddressOf .BusinessLogic.CONTACT_ADDCONTACTBUTTON_Click
        AddHandler .Fields.ContactLog_AddContactLog_SupplierButton.Click, AddressOf .BusinessLogic.CONTACTLOG_ADDCONTACTLOG_SUPPLIERBUTTON_Click
        AddHandler .Fields.ContactGrid.ButtonClick, AddressOf .BusinessLogic.ContactGrid_ButtonClick
        AddHandler .Fields.ContactGrid.GridChanged, AddressOf .BusinessLogic.ContactGrid_GridChanged
        AddHandler .Fields.ContactGrid.Leave, AddressOf .BusinessLogic.ContactGrid_Leave
        AddHandler .Fields.ContactGrid.CellValueChanged, AddressOf .BusinessLogic.ContactGrid_CellValueChanged
        AddHandler .Fields.ContactGrid.RowClick, AddressOf .BusinessLogic.ContactGrid_RowClick
        AddHandler .Fields.ContactGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactGrid_RowDoubleClick
        ' The ContactLog grid gets only button-click and row-double-click handlers, unlike the six
        ' events wired on the Contact grid.
        AddHandler .Fields.ContactLogGrid.ButtonClick, AddressOf .BusinessLogic.ContactLogGrid_ButtonClick
        AddHandler .Fields.ContactLogGrid.RowDoubleClick, AddressOf .BusinessLogic.ContactLogGrid_RowDoubleClick

        ' Only the ContactLog filter combo and five supplier text boxes get change handlers;
        ' address and region text boxes are not wired here.
        AddHandler .Fields.ContactLog_ContactIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ContactLog_ContactIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.SupplierNameTextBox.TextChanged, AddressOf .BusinessLogic.SupplierNameTextBox_TextChanged
        AddHandler .Fields.SupplierNotesTextBox.TextChanged, AddressOf .BusinessLogic.SupplierNotesTextBox_TextChanged
        AddHandler .Fields.SupplierReferenceNumberTextBox.TextChanged, AddressOf .BusinessLogic.SupplierReferenceNumberTextBox_TextChanged
        AddHandler .Fields.TelephoneNumberTextBox.TextChanged, AddressOf .BusinessLogic.TelephoneNumberTextBox_TextChanged
        AddHandler .Fields.VATNumberTextBox.TextChanged, AddressOf .BusinessLogic.VATNumberTextBox_TextChanged
      End With
    End Sub

  End Class

End Namespace
