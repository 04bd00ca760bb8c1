Imports System.Windows.Forms
Imports CloudStreet.WinForms.Security
Imports CloudStreet.WinForms.Settings
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers

''' <summary>
''' The security screens and rules: a user added through the user editor gets its account from the
''' security refresh and logs in; password change; role permissions taking effect at the next login;
''' a role in use kept; the user's own options.
''' </summary>
Partial Public Class ScreenTests

    ''' <summary>
    ''' Fixed once for the run and shared by every test here; the user-name prefixes keep each
    ''' test's user apart.
    ''' </summary>
    Private Shared ReadOnly Suffix As String = (Date.Now.Ticks Mod 100000000).ToString

    ''' <summary>Back to the administrator, data layer and current user, after a test logged in as another user.</summary>
    Private Shared Sub LogInAsAdministrator()
        ' LogIn returns Nothing on success and a message otherwise, as the password test shows.
        Assert.Null(MIRELIA.Main.Program.LogIn(TestDatabase.ADMIN_USERNAME, TestDatabase.ADMIN_PASSWORD))
        ' Drops data cached while another user was logged in.
        APSV.DataLayer.ExpireAllCache()
    End Sub

    Private Shared Function NewUser(userName As String, userRoleID As Integer) As Integer
        ' Saves an active user with the given role; display name and email are built from the user
        ' name.
        Dim result = APSV.DataLayer.DBUser.Save(Nothing, "Test " & userName, userName & "@mirelia.test", True, False, False, Nothing, Nothing, "TU", userName, userRoleID, False)
        Assert.True(result.Success, result.ErrorMessage)
        ' .Value throws if the save returned no ID, though the assertion above already fails then.
        Return result.ReturnValue.Value
    End Function

    ''' <summary>The security refresh creates the accounts of users waiting for one, with their temporary password.</summary>
    Private Shared Function RefreshSecurityAndGetTemporaryPassword(dbUserID As Integer) As String
        ' The temporary password is read before the refresh runs.
        Dim temporaryPassword = APSV.DataLayer.DBUser.Get(dbUserID).GetSingleValue(Of String)(DBUser.Fields.TEMPORARYPASSWORD)
        ' The three callbacks ignore progress lines, warnings and errors; only a critical result
        ' fails the test.
        Dim result = SecurityHelper.ProcessAllSecurity(APSV.DataLayer, Sub(info, isNewLine) Return, Sub(warning) Return, Sub([error]) Return)
        Assert.False(result.IsCriticalError, result.CriticalErrorMessage)
        Return temporaryPassword
    End Function

    <Fact>
    Public Sub UserEditor_RefusesAnEmptyUserName_ThenTheSavedUserLogsInAfterTheSecurityRefresh()
        TestDatabase.Open()
        ' Sets up the program's settings as at start-up before the user editor opens.
        CustomSV.InitialiseAPSV()
        APSV.AppNamespace = System.Configuration.ConfigurationManager.AppSettings("AppNamespace")
        Dim userName = "usr" & Suffix
        ' The first step fills in everything but the user name, so the save is refused with a
        ' message; the second adds the name and saves.
        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.DBUser.Editor.Configuration), New MIRELIA.Main.Screens.DBUser.Editor.SpawnParameters(),
            Sub(fields)
                fields.DisplayNameTextBox.Value = "Una User"
                fields.UserInitialsTextBox.Value = "UU"
                fields.EmailAddressTextBox.Value = "una@mirelia.test"
                ' Role 3, the role the other tests' users get too.
                fields.UserRoleIDComboBox.SelectedValue = 3
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub,
            Sub(fields)
                fields.UserNameTextBox.Value = userName
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, result.Result)
        Assert.Contains(_messages, Function(message) message.Contains("Please enter a User Name"))
        ' A late-bound read of the new user's ID from the dialog's fields.
        Dim dbUserID As Integer = result.Fields.DBUserID
        Dim temporaryPassword = RefreshSecurityAndGetTemporaryPassword(dbUserID)
        Try
            ' The account exists only after the refresh, so this login shows the refresh created
            ' it with the temporary password.
            Assert.Null(MIRELIA.Main.Program.LogIn(userName, temporaryPassword))
            Assert.Equal("Una User", WFSV.CurrentUser.DisplayName)
            ' Role 3 has the Admin group hidden.
            Assert.Equal(PermissionType.Hidden, WFSV.CurrentUser.SecurityContext.GetPermissionType("Admin", True))
        Finally
            ' Restores the administrator whether or not the assertions passed, since later tests
            ' run as the current user.
            LogInAsAdministrator()
        End Try
    End Sub

    <Fact>
    Public Sub PasswordChange_SetsTheAccountsPassword_TheOldOneNoLongerOpensIt()
        TestDatabase.Open()
        Dim userName = "pwd" & Suffix
        Dim dbUserID = NewUser(userName, 3)
        Dim temporaryPassword = RefreshSecurityAndGetTemporaryPassword(dbUserID)

        ' Sets the password straight through the data layer, not through a screen.
        Assert.True(APSV.DataLayer.DBUserPassword.Save(dbUserID, "Changed1!", Nothing).Success)

        Try
            ' NotNull: the temporary password is now refused.
            Assert.NotNull(MIRELIA.Main.Program.LogIn(userName, temporaryPassword))
            Assert.Null(MIRELIA.Main.Program.LogIn(userName, "Changed1!"))
        Finally
            LogInAsAdministrator()
        End Try
    End Sub

    <Fact>
    Public Sub RolePermission_AccessDenied_HidesTheGroupAtTheRolesNextLogin_AndARoleInUseIsKept()
        TestDatabase.Open()
        Dim userName = "rol" & Suffix
        Dim dbUserID = NewUser(userName, 3)
        Dim temporaryPassword = RefreshSecurityAndGetTemporaryPassword(dbUserID)
        ' The role's permission row for the Titles group; Single throws unless there is exactly
        ' one.
        Dim titles = APSV.DataLayer.DBUserRoleSecurity_List.Get(3).Data.AsEnumerable().Single(Function(row) row.Field(Of String)(DBUserRoleSecurity_List.Fields.SECURITYGROUPNAME) = "Titles")

        ' Access denied is stored for that group; it shows at the user's next login, below.
        Dim save = APSV.DataLayer.DBUserRoleSecurity.Save(titles.Field(Of Integer)(DBUserRoleSecurity_List.Fields.USERROLESECURITYID), CInt(MIRELIA.Common.DAL.Constants.DBPermissionType.AccessDenied))
        Assert.True(save.Success, save.ErrorMessage)
        ' The user just made holds role 3, so the delete is refused.
        Dim delete = APSV.DataLayer.DBUserRole.Delete(3)
        Assert.False(delete.Success)
        Assert.Contains("while users hold it", delete.UserErrorMessage)

        Try
            Assert.Null(MIRELIA.Main.Program.LogIn(userName, temporaryPassword))
            ' Denied access shows as Hidden, while another of the role's groups, Parts, stays
            ' Enabled.
            Assert.Equal(PermissionType.Hidden, WFSV.CurrentUser.SecurityContext.GetPermissionType("Titles", True))
            Assert.Equal(PermissionType.Enabled, WFSV.CurrentUser.SecurityContext.GetPermissionType("Parts", True))
        Finally
            LogInAsAdministrator()
            ' Sets the group to full access again so role 3 is as the other tests use it.
            APSV.DataLayer.DBUserRoleSecurity.Save(titles.Field(Of Integer)(DBUserRoleSecurity_List.Fields.USERROLESECURITYID), CInt(MIRELIA.Common.DAL.Constants.DBPermissionType.FullAccess))
        End Try
    End Sub

    <Fact>
    Public Sub Menus_ARoleDeniedUniversalFullAccess_StillGetsItsAdminAndSystemOptions()
        TestDatabase.Open()
        ' Role 1's Universal Full Access row, the role the administrator holds.
        Dim universal = APSV.DataLayer.DBUserRoleSecurity_List.Get(1).Data.AsEnumerable().Single(Function(row) row.Field(Of String)(DBUserRoleSecurity_List.Fields.SECURITYGROUPNAME) = "Universal Full Access")
        Dim userRoleSecurityID = universal.Field(Of Integer)(DBUserRoleSecurity_List.Fields.USERROLESECURITYID)
        Assert.True(APSV.DataLayer.DBUserRoleSecurity.Save(userRoleSecurityID, CInt(MIRELIA.Common.DAL.Constants.DBPermissionType.AccessDenied)).Success)

        Try
            ' Clears cached permissions so the login below reads the denied row.
            APSV.DataLayer.ExpireAllCache()
            APSV.AppNamespace = System.Configuration.ConfigurationManager.AppSettings("AppNamespace")
            Assert.Null(MIRELIA.Main.Program.LogIn(TestDatabase.ADMIN_USERNAME, TestDatabase.ADMIN_PASSWORD))
            Dim topMenu As New CloudStreet.WinForms.Menu.TopMenu
            ' Menus are built for the logged-in administrator; only the top menu's option names
            ' are checked.
            MIRELIA.Main.Menu.MenuManager.CreateMenus(New CloudStreet.WinForms.Menu.LeftMenu, topMenu)
            Dim names = topMenu.MenuOptions.Select(Function(menuOption) menuOption.Name).ToList()
            ' The admin and system options stay despite the denial, while ChangePassword is
            ' absent.
            Assert.Contains("Config_Editor", names)
            Assert.Contains("DBUser_List", names)
            Assert.DoesNotContain("ChangePassword", names)
        Finally
            ' Full access is restored before logging in again, so that login reads the restored
            ' row.
            APSV.DataLayer.DBUserRoleSecurity.Save(userRoleSecurityID, CInt(MIRELIA.Common.DAL.Constants.DBPermissionType.FullAccess))
            LogInAsAdministrator()
        End Try
    End Sub

    <Fact>
    Public Sub UserOptions_AutoCollapseIsSavedAndLoadedAtLogin()
        TestDatabase.Open()
        Dim userName = "opt" & Suffix
        Dim dbUserID = NewUser(userName, 3)
        Dim temporaryPassword = RefreshSecurityAndGetTemporaryPassword(dbUserID)

        ' The option is saved as true before the user logs in.
        Assert.True(APSV.DataLayer.DBUser_Options.Save(dbUserID, True).Success)

        Try
            ' Cleared first, so a true value after login can only have come from the login loading
            ' it.
            WFSV.IsAutoCollapseFilterPanel = False
            Assert.Null(MIRELIA.Main.Program.LogIn(userName, temporaryPassword))
            Assert.True(WFSV.IsAutoCollapseFilterPanel)
        Finally
            ' Reset so later tests do not inherit the user's option.
            WFSV.IsAutoCollapseFilterPanel = False
            LogInAsAdministrator()
        End Try
    End Sub

End Class
