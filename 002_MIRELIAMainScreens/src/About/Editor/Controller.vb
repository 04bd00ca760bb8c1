Namespace About.Editor

    ''' <summary>
    ''' Wires the Close button of the About box.
    ''' </summary>
    Public Class Controller

        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            End With
        End Sub

    End Class

End Namespace
