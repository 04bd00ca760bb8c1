' Synchronises SQL Server security for an application database with the user and role records held
' by the data layer: logins in master, database users, roles, role memberships and permissions.
' ProcessAllSecurity is the entry point. It runs the private steps in a fixed order and returns as
' soon as a step's result is flagged as a critical error. ProcessUser and
' SendEmail_TemporaryPassword are also public, so a single user can be handled outside the full
' run. Each step works on the shared AppDBService for the application database; when it needs
' server-level catalogs it opens its own AppDBService on master with the same server and
' credentials, and closes it before returning. Steps return Nothing when they finish without
' failure, and otherwise a JobHelperResult that carries the error message.
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Structures

Namespace Global.MIRELIA.Common.Helpers
  Public Class SecurityHelper

    Public Structure PasswordResetModel
      Public Property UserName As String
    End Structure

    Public Structure PasswordChangeModel
      Public Property LoginName As String
      Public Property OldPassword As String
      Public Property NewPassword As String
    End Structure

    Public Structure ErrorResult
      Public Property ErrorMessage As String
    End Structure

    Public Structure VerifyLoginModel
      Public Property UserName As String
      Public Property Password As String
      Public Property VerificationCode As String
      Public Property ProcessID As Integer
      Public Property MachineName As String
    End Structure

    ''' <summary>
    ''' Memberships are dropped before roles are processed because SQL Server refuses to drop a role
    ''' that still has members. They are added back only after invalid roles are gone, new roles
    ''' exist and missing users have been created, so the add step can reference them. Permissions
    ''' and the login policy check run last. Login clean-up runs only on a deployment or when the
    ''' data layer reports a live server. A deployment refreshes logins and users for every listed
    ''' user, while an ordinary run only works the password reset queue. The value returned is the
    ''' result of the last step.
    ''' </summary>
    Public Shared Function ProcessAllSecurity(
                           ByRef appDbService As AppDBService,
                           AddInfo As Action(Of String, Boolean),
                           AddWarning As Action(Of String),
                           AddError As Action(Of String),
                           Optional isDeployment As Boolean = False,
                           Optional sqlServerUserList As List(Of String) = Nothing) As JobHelperResult
      Dim result As JobHelperResult = Nothing

      'Check for junk users in the system
      ' Clear inactive Users
      AddInfo.Invoke("Clearing inactive Users ...", True)
      result = ClearInvalidUsers(appDbService, AddInfo)
      If result.IsCriticalError Then Return result

      ' Drop all Role Memberships
      AddInfo.Invoke("Dropping all Role Memberships ...", True)
      result = SQLRoleMemberDropAll(appDbService)
      If result.IsCriticalError Then Return result

      ' Process all Roles
      AddInfo.Invoke("Processing all Roles ...", True)
      result = ProcessAllRoles(appDbService)
      If result.IsCriticalError Then Return result

      ' A caller-supplied sqlServerUserList must hold lower-case user names without the namespace
      ' prefix. ClearInactiveLogins compares it against lower-cased login names with that prefix
      ' stripped.
      If isDeployment OrElse APSV.DataLayer.IsLiveServer Then

        'Clean up SQL Server Logins
        If sqlServerUserList Is Nothing Then
          Dim userCacheItem = APSV.DataLayer.DBUser_SQLServerList.Get(False)
          If Not userCacheItem.Success Then
            Return New JobHelperResult(userCacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
          End If
          ' Lower-casing makes the fetched list match the form ClearInactiveLogins compares
          ' against, e.g. "JSmith" becomes "jsmith".
          sqlServerUserList = (From row In userCacheItem.Data.AsEnumerable
                               Select row.Field(Of String)(DBUser_SQLServerList.Fields.USERNAME).ToLower).ToList
        End If

        ' Clear inactive Logins
        AddInfo.Invoke("Clearing inactive Logins ...", True)
        result = ClearInactiveLogins(appDbService, sqlServerUserList, AddInfo, AddWarning)
        If result.IsCriticalError Then Return result

      End If

      'Check for and add missing SQL Logins
      AddInfo.Invoke("Checking for missing Logins ...", True)
      ' Users whose login is missing get a password reset requested here. On non-deployment runs
      ' the reset queue is worked later in the same run, by ProcessPasswordResets.
      result = CheckForMissingLogins(appDbService, AddInfo, AddWarning, AddError)
      If result.IsCriticalError Then Return result

      ' The two branches are exclusive. A deployment never sends reset emails, and an ordinary run
      ' never recreates users wholesale.
      If isDeployment Then

        'Add missing SQL Logins & SQL Users
        ' Process all Windows Users
        AddInfo.Invoke("Processing all Windows Users ...", True)
        result = ProcessAllSQLServerUsers(appDbService)
        If result.IsCriticalError Then Return result

        'Verify that users passwords match the ones stored in the database on old deployments
        ' Process all User Passwords
        AddInfo.Invoke("Processing all User Passwords ...", True)
        result = ProcessDBUserPassword(appDbService)
        If result.IsCriticalError Then Return result

      Else
        'Check for password resets
        ' Process Password Resets
        AddInfo.Invoke("Processing Password Resets ...", True)
        result = ProcessPasswordResets(appDbService, AddInfo, AddError)
        If result.IsCriticalError Then Return result

      End If

      'Add missing SQL Users
      ' Check for missing Users
      AddInfo.Invoke("Checking for missing Users ...", True)
      result = CreateMissingUsers(appDbService, AddWarning)
      If result.IsCriticalError Then Return result

      'Add all Role Memberships
      AddInfo.Invoke("Adding all Role Memberships ...", True)
      result = SQLRoleMemberAddAll(appDbService)
      If result.IsCriticalError Then Return result

      'Run the Revokes and Grants 
      AddInfo.Invoke("Updating permissions ...", True)
      result = RevokeAndGrant(appDbService, AddInfo, AddWarning)
      If result.IsCriticalError Then Return result

      'Check for logins with password policy checking switched on
      AddInfo.Invoke("Checking Login Password Policy ...", True)
      result = CheckLoginPasswordPolicy(appDbService, AddInfo)
      If result.IsCriticalError Then Return result

      Return result

    End Function

    ''' <summary>
    ''' Ensures one user has a SQL Server login in master and a database user mapped to it. When no
    ''' password is passed, the user's stored TEMPORARYPASSWORD is used. An absent login is created.
    ''' An existing login has its password replaced only when isResetLogin is True; otherwise it is
    ''' left untouched. The database user is then dropped if present and always recreated FOR LOGIN,
    ''' so it points at the login as it now stands. The master connection is closed before the
    ''' database-user work and on every early return after it opens.
    ''' </summary>
    Public Shared Function ProcessUser(dbUserId As Integer, ByRef appDBService As AppDBService, isResetLogin As Boolean, Optional password As String = Nothing) As JobHelperResult

      ' Get the users details
      Dim cacheItem = appDBService.DBUser.Get(dbUserId, False, False)
      If Not cacheItem.Success Then
        Return New JobHelperResult(cacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      End If

      ' Parse the users details
      If password Is Nothing Then password = cacheItem.Data.Rows(0).Field(Of String)(DBUser.Fields.TEMPORARYPASSWORD)
      ' The login name built below is the namespace, an underscore and this user name, with case
      ' kept as stored. For example, "app" and "jsmith" give "app_jsmith".
      Dim userName As String = cacheItem.Data.Rows(0).Field(Of String)(DBUser.Fields.USERNAME)
      Dim webUser As Boolean = cacheItem.Data.Rows(0).Field(Of Boolean)(DBUser.Fields.ISWEBUSER)

      ' Set the SQL Login name
      Dim loginName = String.Format("{0}_{1}", appDBService.APPNAMESPACE, userName)

      ' Check if the SQL Server Login exists
      Dim masterService As New AppDBService
      ' Logins live at server level, so a second service is opened on master using the
      ' application's own server and credentials. Those credentials therefore need rights to read
      ' sys.sql_logins and to create and alter logins.
      masterService.OpenConn(appDBService.DBConnection.AppDbCredentials.Server, "master", appDBService.DBConnection.AppDbCredentials.UserName, appDBService.DBConnection.AppDbCredentials.Password)
      ' The login name is embedded as an N-quoted literal after QuoteLiteral doubles any single
      ' quotes. An empty result means the login does not exist yet.
      Dim loginCheck_CacheItem = masterService.ExecuteSqlSelect(String.Format("SELECT * FROM sys.sql_logins WHERE name COLLATE DATABASE_DEFAULT = N'{0}'", QuoteLiteral(loginName)), Nothing)
      If loginCheck_CacheItem.Success = False Then
        masterService.CloseConn()
        Return New JobHelperResult(loginCheck_CacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      Else

        ' If the SQL Server Login does not exist, then attempt to create it
        If GeneralHelpers.IsEmpty(loginCheck_CacheItem.Data) Then

          ' Create the new Login
          Dim loginCreate_ProcResult = masterService.ExecuteSqlCommand(String.Format("CREATE LOGIN {0} WITH PASSWORD = N'{1}'{2}", QuoteName(loginName), QuoteLiteral(password), If(masterService.IsAzure, "", ", CHECK_POLICY = OFF")), Nothing, True)
          ' The CREATE LOGIN above appends CHECK_POLICY = OFF unless IsAzure is True, in which
          ' case the option is left out. A failure is reported with the user name and the raw
          ' error message.
          If loginCreate_ProcResult.Success = False Then
            masterService.CloseConn()
            Return New JobHelperResult(String.Format("Failed to create login for '{0}': {1}", userName, loginCreate_ProcResult.ErrorMessage), Nothing, False, Nothing)
          End If

        ElseIf isResetLogin Then

          ' Only a reset replaces the password of an existing login. A non-reset call on an
          ' existing login never changes its password.
          Dim updateLogin_ProcResult = masterService.ExecuteSqlCommand(String.Format("ALTER LOGIN {0} WITH PASSWORD = N'{1}'", QuoteName(loginName), QuoteLiteral(password)), Nothing, True)
          If updateLogin_ProcResult.Success = False Then
            masterService.CloseConn()
            Return New JobHelperResult(String.Format("Failed to alter login for '{0}': {1}", userName, updateLogin_ProcResult.ErrorMessage), Nothing, False, Nothing)
          End If

        End If

        ' Master is no longer needed; the remaining statements run against the application
        ' database through appDBService.
        masterService.CloseConn()

        ' Check if the SQL Created
        Dim userCheck_CacheItem = appDBService.ExecuteSqlSelect(String.Format("SELECT * FROM sys.database_principals WHERE name = N'{0}'", QuoteLiteral(userName)), Nothing)
        If Not userCheck_CacheItem.Success Then
          Return New JobHelperResult(userCheck_CacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
        Else

          ' The existing user is dropped rather than reused so that CREATE USER binds it to the
          ' current login, for instance one just created above. DROP USER can fail, for example
          ' when the user owns a schema, and that failure is returned unchanged.
          If GeneralHelpers.IsSingleRow(userCheck_CacheItem.Data) Then
            'if user exists, then drop the user
            Dim userDrop_ProcResult = appDBService.ExecuteSqlCommand(String.Format("DROP USER {0}", QuoteName(userName)), Nothing, False)
            If Not userDrop_ProcResult.Success Then
              Return New JobHelperResult(userDrop_ProcResult.ExtendedErrorMessage, Nothing, False, Nothing)
            End If
          End If

          ' Create the new Database User
          Dim userCreate_ProcResult = appDBService.ExecuteSqlCommand(String.Format("CREATE USER {0} FOR LOGIN {1} WITH DEFAULT_SCHEMA = dbo", QuoteName(userName), QuoteName(loginName)), Nothing, False)
          If Not userCreate_ProcResult.Success Then
            Return New JobHelperResult(userCreate_ProcResult.ExtendedErrorMessage, Nothing, False, Nothing)
          End If

        End If

      End If

      Return Nothing

    End Function

    ''' <summary>
    ''' Used only on deployment. ProcessUser is called without a reset for each listed user. Missing
    ''' logins are therefore created with the stored temporary password, existing logins keep their
    ''' passwords, and every database user is recreated. The loop stops at the first critical error.
    ''' </summary>
    Private Shared Function ProcessAllSQLServerUsers(ByRef appDbService As AppDBService) As JobHelperResult
      Dim cacheItem = appDbService.DBUser_SQLServerList.Get(True)
      If Not cacheItem.Success Then
        Return New JobHelperResult(cacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      End If

      For Each row As DataRow In cacheItem.Data.Rows

        Dim result = ProcessUser(row.Field(Of Integer)(DBUser_SQLServerList.Fields.DBUSERID), appDbService, False, Nothing)
        If result.IsCriticalError Then Return result

      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Runs after SQLRoleMemberDropAll, since DROP ROLE fails on a role that still has members.
    ''' Every role listed as invalid is dropped first, then each role returned by DBUserRole.Get is
    ''' created. Any failing statement ends the step with that statement's error message.
    ''' </summary>
    Private Shared Function ProcessAllRoles(ByRef appDbService As AppDBService) As JobHelperResult

      ' Drop any old roles that have been marked invalid
      Dim cacheItem As CacheItem = appDbService.SQLRole_Invalid.Get()
      If Not cacheItem.Success Then
        Return New JobHelperResult(cacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      End If

      Dim processResult As ProcResult
      Dim roleName As String

      For Each row As DataRow In cacheItem.Data.Rows

        roleName = row.Field(Of String)(SQLRole_Invalid.Fields.SQLROLENAME)

        'Drop this role
        processResult = appDbService.ExecuteSqlCommand(String.Format("DROP ROLE {0}", QuoteName(roleName)), Nothing, False)
        If Not processResult.Success Then
          Return New JobHelperResult(processResult.ExtendedErrorMessage, Nothing, False, Nothing)
        End If

      Next

      ' Add the roles that are not current
      cacheItem = appDbService.DBUserRole.Get(True, False, False, Nothing)
      If Not cacheItem.Success Then
        Return New JobHelperResult(cacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      End If
      For Each row As DataRow In cacheItem.Data.Rows

        ' Role names go through QuoteName, so a name containing spaces or brackets still forms a
        ' valid identifier.
        roleName = row.Field(Of String)(DBUserRole.Fields.SQLROLENAME)

        'Create this role
        processResult = appDbService.ExecuteSqlCommand(String.Format("CREATE ROLE {0}", QuoteName(roleName)), Nothing, False)
        If Not processResult.Success Then
          Return New JobHelperResult(processResult.ExtendedErrorMessage, Nothing, False, Nothing)
        End If

      Next

      Return Nothing

    End Function

    ''' <summary>
    ''' Executes the data-layer command that drops role memberships and converts a failure into a
    ''' JobHelperResult. On success it returns Nothing.
    ''' </summary>
    Private Shared Function SQLRoleMemberDropAll(ByRef appDbService As AppDBService) As JobHelperResult
      Dim processResult = appDbService.SQLRoleMember_DropAll.Execute()
      If Not processResult.Success Then
        Return New JobHelperResult(processResult.ExtendedErrorMessage, Nothing, False, Nothing)
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' The counterpart of SQLRoleMemberDropAll. It runs after roles and missing users exist, so the
    ''' memberships it adds can resolve.
    ''' </summary>
    Private Shared Function SQLRoleMemberAddAll(ByRef appDbService As AppDBService) As JobHelperResult
      Dim processResult = appDbService.SQLRoleMember_AddAll.Execute()
      If Not processResult.Success Then
        Return New JobHelperResult(processResult.ExtendedErrorMessage, Nothing, False, Nothing)
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' Executes the permissions command and sorts its informational output line by line. Lines that
    ''' start with REVOKE, compared case-insensitively, go out together as one warning. Lines that
    ''' start with GRANT go out together as one info message. Any other line is ignored. For
    ''' example, output "REVOKE SELECT ON t FROM r", "GRANT EXECUTE ON p TO r", "Done" produces one
    ''' warning and one info message, and "Done" is dropped.
    ''' </summary>
    Private Shared Function RevokeAndGrant(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String)) As JobHelperResult
      Dim processResult = appDbService.RevokeAndGrant.Execute()
      If Not processResult.Success Then
        Return New JobHelperResult(processResult.ExtendedErrorMessage, Nothing, False, Nothing)

      Else
        ' Some revokes being done should result in warnings
        If processResult.HasInformation Then
          ' Splitting on CRLF, CR and LF with RemoveEmptyEntries copes with any mix of line
          ' endings and produces no blank entries.
          Dim infoLines As List(Of String) = (processResult.InformationString.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)).ToList
          Dim dropDownGrants As List(Of String) = (From x In infoLines Where x.ToUpper.StartsWith("REVOKE")).ToList
          Dim upGrants As List(Of String) = (From x In infoLines Where x.ToUpper.StartsWith("GRANT")).ToList
          If dropDownGrants.Count > 0 Then
            AddWarning.Invoke(String.Join(vbCrLf, dropDownGrants.ToArray))
          End If
          If upGrants.Count > 0 Then
            AddInfo.Invoke(String.Join(vbCrLf, upGrants.ToArray), True)
          End If
        End If
      End If
      Return Nothing

    End Function

    ''' <summary>
    ''' Used only on deployment. Executes the data-layer password check command and passes its
    ''' failure through as a JobHelperResult.
    ''' </summary>
    Private Shared Function ProcessDBUserPassword(ByRef appDbService As AppDBService) As JobHelperResult
      Dim processResult = appDbService.DBUserPassword_IsCurrent.Execute()
      If Not processResult.Success Then
        Return New JobHelperResult(processResult.ExtendedErrorMessage, Nothing, False, Nothing)
      End If
      Return Nothing
    End Function

    ''' <summary>
    ''' Finds this application's logins in master that still have password policy checking on, and
    ''' switches it off one at a time. Each executed ALTER statement is reported as an info message.
    ''' This matches how ProcessUser creates logins outside Azure. The first failure closes master
    ''' and returns, so later logins stay unchanged.
    ''' </summary>
    Private Shared Function CheckLoginPasswordPolicy(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean)) As JobHelperResult

      Dim masterService As New AppDBService
      masterService.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)

      ' Get a list of logins with a password policy check
      Dim logins_CacheItem = masterService.ExecuteSqlSelect("SELECT Name As LoginName FROM sys.sql_logins WHERE is_policy_checked = 1" &
                                                            String.Format(" AND name COLLATE DATABASE_DEFAULT LIKE ('{0}_%')", QuoteLiteral(appDbService.APPNAMESPACE.ToLower)), Nothing)
      If logins_CacheItem.Success = False Then
        masterService.CloseConn()
        Return New JobHelperResult(logins_CacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      Else

        ' Attempt to remove the check
        Dim loginName As String
        Dim alterLogin_ProcResult As ProcResult
        ' When the query returns no rows the loop does nothing and the step still succeeds.
        For Each row As DataRow In logins_CacheItem.Data.Rows
          loginName = row.Field(Of String)("LoginName")
          alterLogin_ProcResult = masterService.ExecuteSqlCommand(String.Format("ALTER LOGIN {0} WITH CHECK_POLICY = OFF", QuoteName(loginName)), Nothing, False)
          If alterLogin_ProcResult.Success Then
            AddInfo.Invoke(alterLogin_ProcResult.CommandText, False)
          Else
            masterService.CloseConn()
            Return New JobHelperResult(String.Format("Failed to disable login policy for '{0}': {1}", loginName, alterLogin_ProcResult.ErrorMessage), Nothing, False, Nothing)
          End If
        Next
        masterService.CloseConn()

      End If

      Return Nothing

    End Function

    ''' <summary>
    ''' Runs first in ProcessAllSecurity. It drops each database user listed as invalid and reports
    ''' each drop as info. The first failing DROP USER ends the step, and users later in the list
    ''' are kept.
    ''' </summary>
    Private Shared Function ClearInvalidUsers(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean)) As JobHelperResult

      Dim sqlUser_CacheItem = appDbService.SQLUser_Invalid.Get()
      If Not sqlUser_CacheItem.Success Then
        Return New JobHelperResult(sqlUser_CacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      End If

      For Each row As DataRow In sqlUser_CacheItem.Data.Rows

        Dim userName As String = row.Field(Of String)(SQLUser_Invalid.Fields.USERNAME)

        'Drop this user
        Dim procResult = appDbService.ExecuteSqlCommand(String.Format("DROP USER {0}", QuoteName(userName)), Nothing, False)
        If Not procResult.Success Then
          Return New JobHelperResult(procResult.ExtendedErrorMessage, Nothing, False, Nothing)
        End If
        AddInfo.Invoke(String.Format("Dropped inactive SQL User '{0}'", userName), False)

      Next

      Return Nothing

    End Function

    ''' <summary>
    ''' Creates a database user for each row of the missing-users list, mapped to the login
    ''' namespace_username. A warning is raised before each one. The namespace keeps its stored case
    ''' here, e.g. "App" and "jsmith" give login "App_jsmith". CREATE USER fails if that login does
    ''' not exist, which ends the step. For this reason the step runs after the login steps in
    ''' ProcessAllSecurity.
    ''' </summary>
    Private Shared Function CreateMissingUsers(ByRef appDbService As AppDBService, AddWarning As Action(Of String)) As JobHelperResult

      Dim sqlUser_CacheItem = appDbService.SQLUser_Missing.Get()
      If Not sqlUser_CacheItem.Success Then
        Return New JobHelperResult(sqlUser_CacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      End If

      'Add missing users
      Dim userName As String
      Dim loginName As String
      Dim procResult As ProcResult
      For Each row As DataRow In sqlUser_CacheItem.Data.Rows
        userName = row.Field(Of String)(SQLUser_Missing.Fields.USERNAME)
        loginName = String.Format("{0}_{1}", appDbService.APPNAMESPACE, userName)
        AddWarning.Invoke(String.Format("The SQL User for '{0}' does not exist, creating SQL User for Login '{1}' ...", userName, loginName))
        procResult = appDbService.ExecuteSqlCommand(String.Format("CREATE USER {0} FOR LOGIN {1} WITH DEFAULT_SCHEMA = dbo", QuoteName(userName), QuoteName(loginName)), Nothing, False)
        If Not procResult.Success Then
          Return New JobHelperResult(procResult.ExtendedErrorMessage, Nothing, False, Nothing)
        End If
      Next

      Return Nothing

    End Function

    ''' <summary>
    ''' Handles each user whose reset email is pending. ProcessUser with isResetLogin True sets the
    ''' login password to the stored temporary password, creating the login if needed, and recreates
    ''' the database user. The temporary password is then emailed. The forced logout runs whatever
    ''' the email outcome. The reset is marked as sent only when the email did not fail critically,
    ''' so a failed email leaves the user pending for a later run while the password has already
    ''' changed and sessions have been ended.
    ''' </summary>
    Private Shared Function ProcessPasswordResets(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddError As Action(Of String)) As JobHelperResult
      Dim resetQueue_CacheItem = APSV.DataLayer.DBUser_IsAllPasswordResetEmailPending.Get()
      If Not resetQueue_CacheItem.Success Then
        Return New JobHelperResult(resetQueue_CacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      End If

      Dim procResult As ProcResult
      Dim subResult As JobHelperResult
      For Each row As DataRow In resetQueue_CacheItem.Data.Rows

        'Set the user's password and create their login
        subResult = ProcessUser(row.Field(Of Integer)(DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID), appDbService, True, Nothing)
        If subResult.IsCriticalError Then
          Return subResult
        End If

        'Send the temp password email
        subResult = SendEmail_TemporaryPassword(row.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.COMPOSITEUSERNAME),
                                                     row.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.DISPLAYNAME),
                                                     row.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.EMAILADDRESS),
                                                     row.Field(Of String)(DBUser_IsAllPasswordResetEmailPending.Fields.TEMPORARYPASSWORD),
                                                     AddInfo)

        ' Attempt to log the user out of any running sessions
        procResult = APSV.DataLayer.DBUser_ForcedLogOutDateTime.Execute(row.Field(Of Integer)(DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID), "Your password has been reset", Nothing)
        If Not procResult.Success Then
          Return New JobHelperResult(procResult.ExtendedErrorMessage, Nothing, False, Nothing)
        End If

        'Abandon processing if sending the email got a critical error
        If subResult.IsCriticalError Then
          Return subResult
        End If

        procResult = appDbService.DBUser_PasswordResetEmailSent.Execute(row.Field(Of Integer)(DBUser_IsAllPasswordResetEmailPending.Fields.DBUSERID))
        If Not procResult.Success Then
          Return New JobHelperResult(procResult.ExtendedErrorMessage, Nothing, False, Nothing)
        End If

      Next

      Return Nothing

    End Function

    ''' <summary>
    ''' Compares the user list against this application's SQL logins in master. Both sides are
    ''' lower-cased, so for example user "JSmith" under namespace "App" is matched against login
    ''' "app_jsmith". A user without a login gets a password reset requested, unless a reset email
    ''' is already pending, so repeated runs do not queue the same user twice. Any failing request
    ''' ends the step.
    ''' </summary>
    Private Shared Function CheckForMissingLogins(ByRef appDbService As AppDBService, AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String), AddError As Action(Of String)) As JobHelperResult

      ' Get a list of all current users
      Dim userList_CacheItem = appDbService.DBUser_SQLServerList.Get(True)
      If Not userList_CacheItem.Success Then
        Return New JobHelperResult(userList_CacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      End If

      Dim appNamespace As String = appDbService.APPNAMESPACE.ToLower

      Dim masterService As New AppDBService
      masterService.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)

      ' Get a list of all current logins
      Dim logins_CacheItem = masterService.ExecuteSqlSelect("SELECT Name As LoginName FROM sys.sql_logins WHERE type_desc = 'SQL_LOGIN'" &
                                                            String.Format(" AND name COLLATE DATABASE_DEFAULT LIKE ('{0}_%')", QuoteLiteral(appNamespace)), Nothing)
      ' Master is closed straight after the query because only the list of names is needed from
      ' it.
      masterService.CloseConn()
      If logins_CacheItem.Success = False Then
        Return New JobHelperResult(logins_CacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      Else

        ' Create a simple list of logins to compare against
        Dim availableLoginNames = (From row In logins_CacheItem.Data.AsEnumerable
                                   Select row.Field(Of String)("LoginName").ToLower).ToList

        ' Check to see if any users are missing logins
        Dim loginName As String
        Dim userName As String
        Dim createResetRequest_ProcResult As ProcResult
        For Each row As DataRow In userList_CacheItem.Data.Rows

          ' Get the users details
          userName = row.Field(Of String)(DBUser_SQLServerList.Fields.USERNAME).ToLower

          ' Predict the login name
          loginName = String.Format("{0}_{1}", appNamespace, userName)

          ' Check if the predicted name is in the available names
          If Not availableLoginNames.Contains(loginName) AndAlso
             Not row.Field(Of Boolean)(DBUser_SQLServerList.Fields.ISALLPASSWORDRESETEMAILPENDING) Then

            'Missing login, add it to the list of users whose passwords should be reset
            AddWarning.Invoke(String.Format("The SQL Login for '{0}' is missing, requesting Password Reset ... ", userName))
            ' The request is recorded by the data layer; this step creates no login itself.
            createResetRequest_ProcResult = appDbService.DBUser_PasswordResetRequest.Execute(row.Field(Of Integer)(DBUser_SQLServerList.Fields.DBUSERID), Nothing, True)
            If Not createResetRequest_ProcResult.Success Then
              Return New JobHelperResult(createResetRequest_ProcResult.ExtendedErrorMessage, Nothing, False, Nothing)
            End If

          End If
        Next

      End If

      Return Nothing
    End Function

    ''' <summary>
    ''' Drops each application login in master whose name, once the lower-case "namespace_" prefix
    ''' is removed, is not in sqlServerUserList. For example, "app_jsmith" is kept only if the list
    ''' contains "jsmith". Each drop is reported as a warning, since it removes server access. The
    ''' first failure closes master and returns.
    ''' </summary>
    Private Shared Function ClearInactiveLogins(ByRef appDbService As AppDBService, sqlServerUserList As List(Of String), AddInfo As Action(Of String, Boolean), AddWarning As Action(Of String)) As JobHelperResult

      Dim appNamespace As String = appDbService.APPNAMESPACE.ToLower

      Dim masterService As New AppDBService
      masterService.OpenConn(appDbService.DBConnection.AppDbCredentials.Server, "master", appDbService.DBConnection.AppDbCredentials.UserName, appDbService.DBConnection.AppDbCredentials.Password)

      ' Get a list of all current logins
      Dim logins_CacheItem = masterService.ExecuteSqlSelect("SELECT Name As LoginName FROM sys.sql_logins WHERE type_desc = 'SQL_LOGIN'" &
                                                            String.Format(" AND name COLLATE DATABASE_DEFAULT LIKE ('{0}_%')", QuoteLiteral(appNamespace)), Nothing)
      If logins_CacheItem.Success = False Then
        masterService.CloseConn()
        Return New JobHelperResult(logins_CacheItem.ExtendedErrorMessage, Nothing, False, Nothing)
      Else

        ' Create a simple list of logins to compare against
        Dim availableLoginNames = (From row In logins_CacheItem.Data.AsEnumerable
                                   Select row.Field(Of String)("LoginName").ToLower).ToList

        Dim loginProcResult As ProcResult
        Dim infoMessage As String
        ' The names were lower-cased above, so the list's entries must also be lower case for
        ' Contains to match.
        For Each loginName In availableLoginNames
          If Not sqlServerUserList.Contains(loginName.Replace(appNamespace & "_", "")) Then

            ' Attempt to drop the missing SQL Login
            loginProcResult = masterService.ExecuteSqlCommand(String.Format("DROP LOGIN {0}", QuoteName(loginName)), Nothing, False)
            If loginProcResult.Success Then
              infoMessage = String.Format("Dropped inactive SQL Login '{0}'", loginName)
              AddWarning.Invoke(infoMessage)
            Else
              masterService.CloseConn()
              Return New JobHelperResult(loginProcResult.ExtendedErrorMessage, Nothing, False, Nothing)
            End If

          End If
        Next

      End If

      masterService.CloseConn()
      Return Nothing

    End Function

    ''' <summary>
    ''' Builds an HTML message that carries the application display name, the composite user name
    ''' and the temporary password, and sends it to one recipient. A critical error from Send is
    ''' returned as is. Otherwise the delivery is logged as info and Nothing is returned. The
    ''' password appears only in the message body, never in the logged text.
    ''' </summary>
    Public Shared Function SendEmail_TemporaryPassword(compositeUserName As String, displayName As String, emailAddress As String, temporaryPassword As String, AddInfo As Action(Of String, Boolean)) As JobHelperResult
      Dim mail As New EmailHelper(Nothing, Nothing)
      With mail
        .Subject = "Your " & APSV.AppDisplayName & " login details"
        .Body = "<p><font face='Arial' size='2'>" &
               String.Format("Please log in to <b>{0}</b> with your username and this temporary password. You will be required to change your password on first login.</p>", APSV.AppDisplayName) &
               "<p>Your login details are:</p><ul>" &
               String.Format("<li>Username: {0}</li>", compositeUserName) &
               String.Format("<li>Password: {0}</li>", temporaryPassword) &
               "</ul></font>"
        .AddRecipient(emailAddress, displayName)
      End With

      Dim subResult = mail.Send(True, Nothing, 2)
      If subResult.IsCriticalError Then
        Return subResult
      Else
        AddInfo.Invoke(String.Format("The temporary password for user {0} has been emailed to {1}", compositeUserName, emailAddress), False)
        Return Nothing
      End If

    End Function

    ''' <summary>
    ''' Makes a bracket-delimited SQL identifier by doubling each closing bracket, e.g. "a]b"
    ''' becomes "[a]]b]". Nothing becomes "[]".
    ''' </summary>
    Private Shared Function QuoteName(name As String) As String
      Return "[" & If(name, "").Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a quoted SQL literal; the caller supplies
    ''' the surrounding quotes. For example, "O'Neil" becomes "O''Neil", and Nothing becomes an
    ''' empty string.
    ''' </summary>
    Private Shared Function QuoteLiteral(value As String) As String
      Return If(value, "").Replace("'", "''")
    End Function

  End Class
End Namespace
