Option Explicit On
Option Infer Off
Option Strict On

Namespace RemoteServer.List

  ''' <summary>
  ''' Connects the list's buttons, grid and filters to BusinessLogic handlers. Fields and
  ''' BusinessLogic must already exist when this is constructed.
  ''' </summary>
  Public Class Controller

    Sub New(config As Configuration)
      With config
        AddHandler .Fields.AddRemoteServerButton.Click, AddressOf .BusinessLogic.ADDREMOTESERVERBUTTON_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
      End With
    End Sub
  End Class
End Namespace
