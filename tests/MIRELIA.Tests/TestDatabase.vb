Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

''' <summary>
''' The database that tests/run.sh loads and serves through the SQL Server stand-in on this machine,
''' opened as the seeded administrator the way the program's start opens it.
''' </summary>
Public Module TestDatabase

    Public Const ADMIN_USERNAME As String = "Admin"
    Public Const ADMIN_PASSWORD As String = "Mirelia1!"

    Public Function Credentials(Optional password As String = ADMIN_PASSWORD) As AppDBCredentials
        ' The program's settings as the tests' App.config holds them (tests/run.sh sets the database and namespace that load.sh took).
        Dim settings = System.Configuration.ConfigurationManager.AppSettings
        Return New AppDBCredentials With {.APPNAMESPACE = settings("AppNamespace"), .Server = settings("Server"), .Database = settings("Database"),
                                          .UserName = settings("AppNamespace") & "_" & ADMIN_USERNAME, .Password = password}
    End Function

    ''' <summary>
    ''' Runs SQL as the local MariaDB administrator on the tests' database, for test data the data layer
    ''' has no call for, and returns what it selects (tab-separated, without column names).
    ''' </summary>
    Public Function RunAsAdministrator(sql As String) As String
        Dim info As New ProcessStartInfo("mariadb", $"-N -B {System.Configuration.ConfigurationManager.AppSettings("Database")}") With {
            .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True, .UseShellExecute = False}
        Using mariadb = Process.Start(info)
            mariadb.StandardInput.Write(sql)
            mariadb.StandardInput.Close()
            Dim output = mariadb.StandardOutput.ReadToEnd()
            Dim errors = mariadb.StandardError.ReadToEnd()
            mariadb.WaitForExit()
            Assert.True(mariadb.ExitCode = 0, errors)
            Return output.Trim()
        End Using
    End Function

    Public Sub Open()
        If APSV.DataLayer IsNot Nothing Then Return
        Dim credentials = TestDatabase.Credentials()
        APSV.DataLayer = New AppDBService(credentials)
        Assert.True(APSV.DataLayer.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password),
                    APSV.DataLayer.DBConnection.ConnectionError)
    End Sub

End Module
