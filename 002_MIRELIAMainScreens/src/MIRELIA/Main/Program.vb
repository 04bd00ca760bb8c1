Imports System.Configuration
Imports CloudStreet.WinForms.Helpers
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers

Namespace Global.MIRELIA.Main
''' <summary>
''' The program's start: the settings (App.config), the data layer's host hooks, the login dialog
''' and the main window. A class, not a Module, so that its Main does not stand for the name Main
''' in the namespaces below MIRELIA.Main.
''' </summary>
Public NotInheritable Class Program

    ''' <summary>
    ''' The login dialog opens from the main window before it is shown; it calls LogIn until the
    ''' user is in or cancels. The main window is the default instance the screens reach as MainForm.
    ''' </summary>
    <STAThread>
    Public Shared Sub Main()
        Application.EnableVisualStyles()
        APSV.AppNamespace = ConfigurationManager.AppSettings("AppNamespace")
        APSV.AppDisplayName = ConfigurationManager.AppSettings("AppDisplayName")
        Common.CustomSV.InitialiseAPSV()

        APSV.ShowDALHourGlass = Sub() Cursor.Current = Cursors.WaitCursor
        APSV.HideDALHourGlass = Sub() Cursor.Current = Cursors.Default
        APSV.ShowProcessHourGlass = APSV.ShowDALHourGlass
        APSV.HideProcessHourGlass = APSV.HideDALHourGlass
        APSV.ShowEmailHourGlass = APSV.ShowDALHourGlass
        APSV.HideEmailHourGlass = APSV.HideDALHourGlass
        APSV.HandleDALIsMaxRows = Sub(item) MessageBoxHelper.ShowOK($"Only the first {item.MaxRows} rows of '{item.RootDisplayName}' are shown. Please narrow the filters to see the rest.")

        If Screens.My.Forms.MainForm.OpenDialog(GetType(Screens.Login_Full.Editor.Configuration), Nothing).Result <> DialogResult.OK Then Return
        Application.Run(Screens.My.Forms.MainForm)
    End Sub

    ''' <summary>
    ''' Connects as the user's account {APPNAMESPACE}_{UserName}, records the login and loads the
    ''' current user with the role's permissions. Returns Nothing when the user is in, otherwise
    ''' the server's reason.
    ''' </summary>
    Public Shared Function LogIn(userName As String, password As String) As String
        Dim credentials As New AppDBCredentials With {
            .Server = ConfigurationManager.AppSettings("Server"),
            .Database = ConfigurationManager.AppSettings("Database"),
            .APPNAMESPACE = APSV.AppNamespace,
            .UserName = $"{APSV.AppNamespace}_{userName}",
            .Password = password}
        APSV.DataLayer = New Common.DAL.AppDBService(credentials)
        If Not APSV.DataLayer.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password) Then Return APSV.DataLayer.DBConnection.ConnectionError

        Dim loginResult As ProcResult = APSV.DataLayer.Login.Execute(Nothing, False, Environment.MachineName, Process.GetCurrentProcess().Id)
        If Not loginResult.Success Then Return loginResult.UserErrorMessage()

        Dim user As CacheItem = APSV.DataLayer.DBUser.Get(loginResult.ReturnValue)
        If Not user.Success Then Return user.UserErrorMessage()
        If Not user.IsSingleRow Then Return user.SingleRowUserDataErrorMessage()
        Dim userRoleID As Integer = user.Data.Rows(0).Field(Of Integer)(DBUser.Fields.USERROLEID)

        Dim rolePermissions As CacheItem = APSV.DataLayer.Permissions.Get(userRoleID)
        If Not rolePermissions.Success Then Return rolePermissions.UserErrorMessage()
        If rolePermissions.IsEmpty Then Return rolePermissions.EmptyDataErrorMessage

        WFSV.IsAutoCollapseFilterPanel = user.Data.Rows(0).Field(Of Boolean)(DBUser.Fields.ISAUTOCOLLAPSEFILTERPANEL)

        Dim loggedInUser As New CurrentUser With {
            .UserID = loginResult.ReturnValue.Value,
            .DisplayName = user.Data.Rows(0).Field(Of String)(DBUser.Fields.DISPLAYNAME),
            .UserRoleID = userRoleID,
            .UserRole = rolePermissions.Data.Rows(0).Field(Of String)(Permissions.Fields.USERROLENAME)}
        For Each row As DataRow In rolePermissions.Data.Rows
            ' Access Denied (and any other type) hides what the group guards.
            Dim permission As PermissionType = PermissionType.Hidden
            Select Case CType(row.Field(Of Integer)(Permissions.Fields.PERMISSIONTYPEID), DBPermissionType)
                Case DBPermissionType.FullAccess : permission = PermissionType.Enabled
                Case DBPermissionType.ReadOnly : permission = PermissionType.ReadOnly
            End Select
            loggedInUser.SecurityContext.Permissions(row.Field(Of String)(Permissions.Fields.SECURITYGROUPNAME)) = permission
        Next
        WFSV.CurrentUser = loggedInUser
        Return Nothing
    End Function

End Class
End Namespace
