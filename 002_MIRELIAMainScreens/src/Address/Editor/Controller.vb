Namespace Address.Editor

    ''' <summary>
    ''' Connects the button and text box events to BusinessLogic handlers. Configuration.Initialise
    ''' builds it once, after Fields and BusinessLogic, because AddressOf .BusinessLogic reads that
    ''' property when each handler is wired.
    ''' </summary>
    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                ' Save is also reached by Enter, through AcceptButton, and by Alt+S, which calls
                ' the handler directly rather than through this event.
                AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_ExtPostcodeMapButton.Click, AddressOf .BusinessLogic.MAIN_EXTPOSTCODEMAPBUTTON_Click

                'Controls
                AddHandler .Fields.Address1TextBox.TextChanged, AddressOf .BusinessLogic.Address1TextBox_TextChanged
                ' Each text box has its own handler, and every one of them marks the address
                ' dirty.
                AddHandler .Fields.Address2TextBox.TextChanged, AddressOf .BusinessLogic.Address2TextBox_TextChanged
                AddHandler .Fields.Address3TextBox.TextChanged, AddressOf .BusinessLogic.Address3TextBox_TextChanged
                AddHandler .Fields.TownTextBox.TextChanged, AddressOf .BusinessLogic.TownTextBox_TextChanged
                AddHandler .Fields.CountyTextBox.TextChanged, AddressOf .BusinessLogic.CountyTextBox_TextChanged
                AddHandler .Fields.PostcodeTextBox.TextChanged, AddressOf .BusinessLogic.PostcodeTextBox_TextChanged
                AddHandler .Fields.CountryTextBox.TextChanged, AddressOf .BusinessLogic.CountryTextBox_TextChanged
            End With
        End Sub

    End Class

End Namespace
