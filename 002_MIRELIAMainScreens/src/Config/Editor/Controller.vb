' Connects the dialog's controls to BusinessLogic. The save and cancel buttons' Click events and
' each input's change event are routed to matching handlers, using ValueChanged for the date
' picker and TextChanged for the text boxes. Configuration.Initialise constructs it once, after
' Fields and BusinessLogic exist, because the handlers are taken from those two objects.
Imports MIRELIA.Common

Namespace Config.Editor
    Public Class Controller
        Public Sub New(config As Configuration)
            With config
                ' Handlers are added in the constructor and never removed here, so a second
                ' Controller built for the same Fields would make each event run its handler
                ' twice.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

                'INPUT CONTROLS
                AddHandler .Fields.CompanyEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.CompanyEmailAddressTextBox_TextChanged
                AddHandler .Fields.CompanyFooterTextTextBox.TextChanged, AddressOf .BusinessLogic.CompanyFooterTextTextBox_TextChanged
                AddHandler .Fields.CurrentDateTimeDateTimePicker.ValueChanged, AddressOf .BusinessLogic.CurrentDateTimeDateTimePicker_ValueChanged
                AddHandler .Fields.OrderNumberPrefixTextBox.TextChanged, AddressOf .BusinessLogic.OrderNumberPrefixTextBox_TextChanged
                AddHandler .Fields.QuotePriceDetailsTextTextBox.TextChanged, AddressOf .BusinessLogic.QuotePriceDetailsTextTextBox_TextChanged
                AddHandler .Fields.QuoteResponsibilityTextTextBox.TextChanged, AddressOf .BusinessLogic.QuoteResponsibilityTextTextBox_TextChanged
                AddHandler .Fields.QuoteServiceExchangeTextTextBox.TextChanged, AddressOf .BusinessLogic.QuoteServiceExchangeTextTextBox_TextChanged
                AddHandler .Fields.ReportAddressTextTextBox.TextChanged, AddressOf .BusinessLogic.ReportAddressTextTextBox_TextChanged
                AddHandler .Fields.ReportContactTextTextBox.TextChanged, AddressOf .BusinessLogic.ReportContactTextTextBox_TextChanged
                AddHandler .Fields.ReportFileFolderTextBox.TextChanged, AddressOf .BusinessLogic.ReportFileFolderTextBox_TextChanged
                AddHandler .Fields.TestEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.TestEmailAddressTextBox_TextChanged

            End With
        End Sub

    End Class
End Namespace
