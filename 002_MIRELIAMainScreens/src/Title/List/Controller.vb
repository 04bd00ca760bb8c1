' ReSharper disable once CheckNamespace
Namespace Title.List
Public Class Controller

    ''' <summary>
    ''' Connects the save and cancel buttons and the grid events to BusinessLogic handlers. The
    ''' constructor reads config.Fields and config.BusinessLogic, so both must already exist, and it
    ''' never removes these handlers.
    ''' </summary>
    Public Sub New(config As Configuration)
        With config
            'Control Events
            'save\cancel buttons
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            'Grid events
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            ' GridChanged revalidates the changed row and then refreshes the save and cancel
            ' permissions.
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
        End With
    End Sub


End Class
End Namespace
