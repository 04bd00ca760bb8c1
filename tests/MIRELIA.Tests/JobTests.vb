Imports System.Diagnostics
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports MIRELIA.Common
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Jobs

''' <summary>
''' The background jobs run through JobManager.Execute, as the scheduler example runs them, against
''' the database, the SMTP sink and Azurite that tests/run.sh starts (hosts/start.sh).
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' Names the local backup folder and, lower-cased with underscores turned into hyphens, the
    ''' blob container.
    ''' </summary>
    Private ReadOnly _database As String = System.Configuration.ConfigurationManager.AppSettings("Database")
    ''' <summary>
    ''' Prefixes each database login as namespace_username, and appears in the subject of the
    ''' timeout alert mail.
    ''' </summary>
    Private ReadOnly _namespace As String = System.Configuration.ConfigurationManager.AppSettings("AppNamespace")
    ''' <summary>
    ''' The mail sink writes each message it receives as a file in the mail/new folder under
    ''' MIRELIA_HOSTS_DIR, or under /tmp/mirelia-hosts when that variable is not set.
    ''' </summary>
    Private ReadOnly _mailFolder As String = Path.Combine(If(Environment.GetEnvironmentVariable("MIRELIA_HOSTS_DIR"), "/tmp/mirelia-hosts"), "mail", "new")

    ''' <summary>
    ''' Expiring all cache at the start keeps earlier tests' cached reads from leaking into job
    ''' runs.
    ''' </summary>
    Public Sub New()
        TestDatabase.Open()
        CustomSV.InitialiseAPSV()
        APSV.AppNamespace = _namespace
        APSV.AppDisplayName = "MIRELIA"
        APSV.DataLayer.ExpireAllCache()
    End Sub

    ''' <summary>
    ''' Fails the test unless the job completes, with or without warnings. The failure message names
    ''' the job, its result and its error text.
    ''' </summary>
    Private Function Run(jobID As Integer, Optional scheduleID As Integer? = Nothing, Optional scheduleDateTime As Date? = Nothing) As JobExecutionResult
        Dim result = JobManager.Execute(jobID:=jobID, scheduleID:=scheduleID, scheduleDateTime:=scheduleDateTime)
        Assert.True(result.Result = EventStatus.Completed OrElse result.Result = EventStatus.CompletedWithWarnings, $"Job {jobID}: {result.Result} {result.JobErrorMessage}")
        Return result
    End Function

    ''' <summary>The text of each message the sink received since a time, its base64 body decoded.</summary>
    Private Function MailSince(since As Date) As List(Of String)
        Return (From f In New DirectoryInfo(_mailFolder).GetFiles() Where f.LastWriteTime >= since.AddSeconds(-1)
                Let text = File.ReadAllText(f.FullName), parts = text.Split({vbLf & vbLf, vbCrLf & vbCrLf}, 2, StringSplitOptions.None)
                Select parts(0) & vbLf & Encoding.UTF8.GetString(Convert.FromBase64String(parts(1).Trim()))).ToList()
    End Function

    ''' <summary>
    ''' Returns whether a connection opens as the prefixed login with this password.
    ''' </summary>
    Private Function CanLogIn(userName As String, password As String) As Boolean
        Dim c = TestDatabase.Credentials()
        Return New AppDBService(c).OpenConn(c.Server, c.Database, $"{_namespace}_{userName}", password)
    End Function

    <Fact>
    Public Sub SecurityRefresh_CreatesPendingAccountsMailsTheirPasswordAndDropsInactiveUsers()
        Dim suffix = (Date.Now.Ticks Mod 100000000).ToString
        Dim pending = "jbp" & suffix, leaver = "jbl" & suffix
        ' Both users are inserted with status 5 and a temporary password, which job 750 turns into
        ' real database logins.
        TestDatabase.RunAsAdministrator($"INSERT INTO DBUser (UserName, DisplayName, EmailAddress, UserRoleID, UserStatusID, TemporaryPassword) VALUES " &
            $"('{pending}', 'Pat Pending', 'pat@client.test', 1, 5, 'Tp{suffix}!'), ('{leaver}', 'Lee Leaver', 'lee@client.test', 1, 5, 'Tl{suffix}!')")
        Dim start = Date.Now
        Try
            ' Job 750 creates both logins and mails the pending user their username and temporary
            ' password.
            Run(750)
            Assert.True(CanLogIn(pending, $"Tp{suffix}!"))
            Assert.True(CanLogIn(leaver, $"Tl{suffix}!"))
            Assert.Contains(MailSince(start), Function(m) m.Contains("Your MIRELIA login details") AndAlso m.Contains($"Username: {pending}") AndAlso m.Contains($"Password: Tp{suffix}!"))

            ' Marking the leaver inactive and expiring the cache makes the second run of job 750
            ' see the change. That run drops the leaver's login but keeps the pending user's.
            TestDatabase.RunAsAdministrator($"UPDATE DBUser SET IsActive = FALSE WHERE UserName = '{leaver}'")
            APSV.DataLayer.ExpireAllCache()
            Run(750)
            Assert.False(CanLogIn(leaver, $"Tl{suffix}!"))
            Assert.True(CanLogIn(pending, $"Tp{suffix}!"))
        Finally
            ' Runs whatever the assertions did, so the database logins created by the job do not
            ' outlive the test.
            TestDatabase.RunAsAdministrator($"DROP USER IF EXISTS '{_namespace}_{pending}'@'%', '{_namespace}_{leaver}'@'%'")
        End Try
    End Sub

    <Fact>
    Public Sub ExecProcJobs_CleanTheDatabasesOwnRows()
        Dim mark = "jb" & (Date.Now.Ticks Mod 100000000).ToString
        ' Seeds one address, three error rows (100 days old, new, and a type-12 row 2 days old),
        ' an unverified user, a 40-day-old login session and two event rows for job 441, all
        ' tagged with the mark.
        TestDatabase.RunAsAdministrator($"INSERT INTO Address (Address1) VALUES ('{mark}');" &
            $"INSERT INTO ErrorLog (ErrorDateTime, EventName, ErrorTypeID) VALUES (NOW() - INTERVAL 100 DAY, '{mark}old', 1), (NOW(), '{mark}new', 1), (NOW() - INTERVAL 2 DAY, '{mark}retry', 12);" &
            $"INSERT INTO DBUser (UserName, DisplayName, UserRoleID, UserStatusID) VALUES ('{mark}', 'Never Verified', 1, 2);" &
            $"INSERT INTO LoginSession (DBUserID, AddedDateTime) VALUES (1, NOW() - INTERVAL 40 DAY);" &
            $"INSERT INTO EventLog (EventStatusID, JobID, StartDateTime, Notes) VALUES (2, 441, NOW() - INTERVAL 100 DAY, '{mark}'), (1, 441, NOW() - INTERVAL 2 DAY, '{mark}stale')")
        ' Each cleanup job must complete, and they run in this order.
        For Each jobID In {1905, 1665, 851, 2245, 1667, 1666, 1944, 441}
            Run(jobID)
        Next
        ' Scalar subqueries give one row that counts what each cleanup left behind.
        Dim left = APSV.DataLayer.ExecuteSqlSelect(
            $"SELECT (SELECT COUNT(*) FROM Address WHERE Address1 = '{mark}') AS Addresses, " &
            $"(SELECT GROUP_CONCAT(EventName ORDER BY EventName) FROM ErrorLog WHERE EventName LIKE '{mark}%') AS Errors, " &
            $"(SELECT COUNT(*) FROM DBUser WHERE UserName = '{mark}') AS Users, " &
            $"(SELECT COUNT(*) FROM LoginSession WHERE AddedDateTime < NOW() - INTERVAL 30 DAY) AS Sessions, " &
            $"(SELECT GROUP_CONCAT(EventStatusID) FROM EventLog WHERE Notes LIKE '{mark}%') AS Events")
        Assert.True(left.IsSingleRow, left.ExtendedErrorMessage)
        With left.Data.Rows(0)
            ' Only the new error row survives, and no session older than 30 days remains. Of the
            ' two marked event rows, exactly one is left, and its status is 5.
            Assert.Equal(0L, CLng(.Item("Addresses")))
            Assert.Equal(mark & "new", .Item("Errors"))
            Assert.Equal(0L, CLng(.Item("Users")))
            Assert.Equal(0L, CLng(.Item("Sessions")))
            Assert.Equal("5", .Item("Events"))
        End With
    End Sub

    <Fact>
    Public Sub BackupJobs_WriteCompressTheBackupAndUploadIt_OldOnesDeleted()
        ' Seeds a local backup whose creation and write times are set 10 days back, for job 473 to
        ' prune.
        Dim folder = $"/tmp/mirelia-backups/{_database}"
        Directory.CreateDirectory(folder)
        Dim oldFile = Path.Combine(folder, $"{_database}_2000_01_01_0000.bak.gz")
        File.WriteAllText(oldFile, "old")
        File.SetCreationTime(oldFile, Date.Now.AddDays(-10)) : File.SetLastWriteTime(oldFile, Date.Now.AddDays(-10))
        ' For a database named "My_Db" the container is "my-db-backups".
        Dim blobs As New BlobStorageHelper(Enums.RemoteServer.BackupBlobStorage, $"{_database.ToLower.Replace("_", "-")}-backups")
        blobs.DeleteFile("old.bak.gz")
        ' The creationdatetime metadata is written 10 days back in sortable "s" form, so job 754
        ' treats this blob as old.
        Dim upload = blobs.UploadFile("old.bak.gz", Nothing, New MemoryStream(Encoding.UTF8.GetBytes("old")),
                                      New List(Of BlobStorageHelper.MetadataItem) From {New BlobStorageHelper.MetadataItem("creationdatetime", Date.Now.AddDays(-10).ToString("s"))})
        Assert.False(upload.IsCriticalError, upload.CriticalErrorMessage)
        ' Taking the start one second early keeps a backup written in the same second from being
        ' missed.
        Dim start = Date.Now.AddSeconds(-1)

        ' Job 442 must leave exactly one new .bak.gz, and no uncompressed .bak, that decompresses
        ' to a dump containing the DBScheduleJob table.
        Run(442)
        Dim backup = New DirectoryInfo(folder).GetFiles("*.bak.gz").Where(Function(f) f.LastWriteTime >= start).Single()
        Using gz As New GZipStream(backup.OpenRead(), CompressionMode.Decompress), reader As New StreamReader(gz)
            Assert.Contains("CREATE TABLE `DBScheduleJob`", reader.ReadToEnd())
        End Using
        Assert.Empty(New DirectoryInfo(folder).GetFiles("*.bak"))
        ' Job 473 removes the 10-day-old local file but keeps the new backup.
        Run(473)
        Assert.False(File.Exists(oldFile))
        Assert.True(File.Exists(backup.FullName))

        ' Deleting the new backup's blob means its presence after job 753 can only come from that
        ' job's upload.
        blobs.DeleteFile(backup.Name)
        Run(753)
        Dim uploaded = New DirectoryInfo(folder).GetFiles("*.bak.gz").OrderByDescending(Function(f) f.LastWriteTime).First().Name
        Assert.Contains(uploaded, blobs.GetBlobList().Item2)
        ' Job 754 keeps the fresh upload and removes the blob dated 10 days back.
        Run(754)
        Dim left = blobs.GetBlobList().Item2
        Assert.Contains(uploaded, left)
        Assert.DoesNotContain("old.bak.gz", left)
    End Sub

    <Fact>
    Public Sub SQLTimeoutAlert_MailsTheTimeoutsToTheAlertRecipients()
        Dim mark = "jb" & (Date.Now.Ticks Mod 100000000).ToString
        ' Two type-15 errors under the same event name must appear in the alert mail as that name
        ' with a count of 2.
        TestDatabase.RunAsAdministrator($"INSERT INTO ErrorLog (EventName, ErrorTypeID) VALUES ('{mark}', 15), ('{mark}', 15)")
        Dim start = Date.Now
        Run(2309)
        Assert.Contains(MailSince(start), Function(m) m.Contains($"SQL Timeout Alert for {_namespace}") AndAlso m.Contains($"{mark}: 2"))
    End Sub

    <Fact>
    Public Sub TaskList_ListsAScheduleUntilItsSlotHasRun()
        ' Finds schedule 2's row in the task list for 1, or Nothing once that schedule no longer
        ' appears.
        Dim errorLogRetry = Function() APSV.DataLayer.DBScheduleJob_TaskList.Get(1).Data.AsEnumerable.FirstOrDefault(
                                Function(r) r.Field(Of Integer?)(Silos.DBScheduleJob_TaskList.Fields.SCHEDULEID) = 2)
        Dim task = errorLogRetry()
        Assert.NotNull(task)
        Assert.Equal(851, task.Field(Of Integer)(Silos.DBScheduleJob_TaskList.Fields.JOBID))
        ' Running job 851 with the schedule ID and its slot time records that slot as run. After
        ' the cache is expired, the task list drops the schedule.
        Run(851, 2, task.Field(Of Date)(Silos.DBScheduleJob_TaskList.Fields.SCHEDULEDATETIME))
        APSV.DataLayer.ExpireAllCache()
        Assert.Null(errorLogRetry())
    End Sub

    <Fact>
    Public Sub Execute_AbortsForAnUnknownJobOrWithoutTheEmailServer()
        ' A job ID with no DBScheduleJob record aborts with a critical error naming that ID.
        Dim unknown = JobManager.Execute(jobID:=999999)
        Assert.Equal(EventStatus.AbortedWithCriticalError, unknown.Result)
        Assert.Contains("The DBScheduleJob record for JobID = 999999 could not be found", unknown.JobErrorMessage)

        ' Renumbering RemoteServer 1 to 99 hides the email server record, so job 441 aborts. The
        ' Finally block restores it and expires the cache so later tests find it again.
        TestDatabase.RunAsAdministrator("UPDATE RemoteServer SET RemoteServerID = 99 WHERE RemoteServerID = 1")
        Try
            APSV.DataLayer.ExpireAllCache()
            Dim noServer = JobManager.Execute(jobID:=441)
            Assert.Equal(EventStatus.AbortedWithCriticalError, noServer.Result)
            Assert.Equal("The Email Remote Server record could not be found", noServer.JobErrorMessage)
        Finally
            TestDatabase.RunAsAdministrator("UPDATE RemoteServer SET RemoteServerID = 1 WHERE RemoteServerID = 99")
            APSV.DataLayer.ExpireAllCache()
        End Try
    End Sub

End Class
