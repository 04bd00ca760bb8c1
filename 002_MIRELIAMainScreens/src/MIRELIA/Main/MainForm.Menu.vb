Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Interfaces
Imports MIRELIA.Common.Helpers

Namespace Global.MIRELIA.Main.BaseForms
Partial Public Class MainForm

#Region "Start"

    ''' <summary>
    ''' When the next screen opened from the menu should build its view afresh instead of reusing
    ''' an open screen of its kind.
    ''' </summary>
    Private _isRedrawNextView As Boolean

    ''' <summary>
    ''' Runs when the window first shows, after the login: the title and the menus the user's role
    ''' allows.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        Text = APSV.AppDisplayName
        ' The bounds serve where no window manager maximises the window (e.g. under Xvfb).
        Bounds = Screen.PrimaryScreen.WorkingArea
        WindowState = FormWindowState.Maximized
        Global.MIRELIA.Main.Menu.MenuManager.CreateMenus(LeftMenu, TopMenu)
        AddHandler TopMenu.OptionClick, AddressOf MenuOption_Click
        AddHandler LeftMenu.OptionClick, AddressOf MenuOption_Click
        MyBase.OnLoad(e)
    End Sub

#End Region

#Region "Menu"

    ''' <summary>
    ''' The option X_Kind opens the screen MIRELIA.Main.Screens.X.Kind: editors as dialogs, lists
    ''' and details in the main window.
    ''' </summary>
    Private Sub MenuOption_Click(sender As Object, optionName As String)
        ' Change Password is the current user's DBUserPassword editor.
        If optionName = "ChangePassword" Then optionName = "DBUserPassword_Editor"
        Select Case optionName
            Case "RefreshCache"
                APSV.DataLayer.ExpireAllCache()
            Case "RedrawNextView"
                _isRedrawNextView = True
            Case Else
                Dim kindIndex As Integer = optionName.LastIndexOf("_"c)
                Dim screenNamespace As String = "MIRELIA.Main.Screens." & If(kindIndex < 0, optionName, optionName.Remove(kindIndex, 1).Insert(kindIndex, "."))
                Dim configurationType As Type = GetType(MainForm).Assembly.GetType(screenNamespace & ".Configuration")
                If configurationType Is Nothing Then
                    MessageBoxHelper.ShowOK($"'{optionName}' is not available in this version of {APSV.AppDisplayName}.")
                    Return
                End If

                Dim spawnParametersType As Type = GetType(MainForm).Assembly.GetType(screenNamespace & ".SpawnParameters")
                Dim spawnParameters As ISpawnParameters = If(spawnParametersType Is Nothing, Nothing, CType(Activator.CreateInstance(spawnParametersType), ISpawnParameters))
                If screenNamespace.EndsWith(".Editor") Then
                    OpenDialog(configurationType, spawnParameters)
                Else
                    OpenScreen(configurationType, spawnParameters, Not _isRedrawNextView)
                    _isRedrawNextView = False
                End If
        End Select
    End Sub

#End Region

End Class
End Namespace
