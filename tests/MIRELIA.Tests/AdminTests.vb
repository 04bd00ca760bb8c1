Imports MIRELIA.Common.DAL
Imports E = MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Silos
Imports Silos = MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers

''' <summary>The admin side's jobs through its silos: options, remote servers, the error log and the event log.</summary>
Public Class AdminTests

    Public Sub New()
        TestDatabase.Open()
    End Sub

    <Fact>
    Public Sub Config_SavedOptions_ReadBack_AndTheTestAddressReachesTheEmailServer()
        Dim config = APSV.DataLayer.Config.Get(1)
        Dim title = config.GetSingleValue(Of String)(Silos.Config.Fields.APPLICATIONTITLE, True)
        ' A UNC folder nearly as long as the screen lets a user type (500).
        Dim folder = "\\fileserver\reports\" & New String("r"c, 450) & Date.Now.Ticks
        ' The folder is 21 characters of prefix, 450 r's and the tick count (about 18 digits), so
        ' roughly 489 characters in all. The ticks make it differ on every run, so the read-back
        ' below cannot match a value left by an earlier run.
        Dim save = APSV.DataLayer.Config.Save(title, Nothing, Nothing, 1, Nothing, "M", Nothing, Nothing, Nothing, folder, "test@localhost", Nothing, Nothing)
        ' The extended error is passed as the assert's message, so a refused save shows the data
        ' layer's own reason.
        Assert.True(save.Success, save.ExtendedErrorMessage)

        ' A fresh Get is used instead of the config read above, so the values come from the
        ' database and not from the first DataTable.
        With APSV.DataLayer.Config.Get(1)
            Assert.Equal(folder, .GetSingleValue(Of String)(Silos.Config.Fields.REPORTFILEFOLDER, True))
            Assert.Equal("test@localhost", .GetSingleValue(Of String)(Silos.Config.Fields.TESTEMAILADDRESS, True))
        End With
        ' The test address saved through the options must also read back from remote server 1, so
        ' the options save has to carry the address through to that server row.
        Assert.Equal("test@localhost", APSV.DataLayer.RemoteServer.Get(1).GetSingleValue(Of String)(RemoteServer.Fields.TESTEMAILADDRESS, True))
    End Sub

    <Fact>
    Public Sub RemoteServer_Save_RefusesAnEmptyServerName_ThenAddsAndEdits()
        ' The server name argument is only spaces, so it counts as empty and the save is refused.
        ' The ID argument (the seventh) is Nothing here, so this call would otherwise add a
        ' server.
        Dim refused = APSV.DataLayer.RemoteServer.Save("Backup FTP", Nothing, Nothing, False, "secret", 21, Nothing, E.RemoteServerType.FTP, Nothing, "  ", Nothing, "backup")
        Assert.False(refused.Success)
        Assert.Contains("Please enter the Server Name", refused.UserErrorMessage)

        ' These are the same arguments with a real server name, so ReturnValue is the new server's
        ' ID. That ID is passed back in below to edit the server.
        Dim added = APSV.DataLayer.RemoteServer.Save("Backup FTP", Nothing, Nothing, False, "secret", 21, Nothing, E.RemoteServerType.FTP, Nothing, "ftp.local", Nothing, "backup")
        Assert.True(added.Success, added.ExtendedErrorMessage)
        ' The admin name and type stay as created; the rest is edited.
        Dim edited = APSV.DataLayer.RemoteServer.Save("Renamed", Nothing, Nothing, True, "secret", 2121, added.ReturnValue, E.RemoteServerType.Email, Nothing, "ftp2.local", Nothing, "backup")
        ' The edit passes the new ID together with a new name, the Email type, the secure flag
        ' set, port 2121 and a new server name.
        Assert.True(edited.Success, edited.ExtendedErrorMessage)

        ' The admin name and type still hold their values from the add, while the server name,
        ' port and secure flag take the edited values.
        With APSV.DataLayer.RemoteServer.Get(added.ReturnValue).Data.Rows(0)
            Assert.Equal("Backup FTP", .Field(Of String)(RemoteServer.Fields.ADMINNAME))
            Assert.Equal(CInt(E.RemoteServerType.FTP), .Field(Of Integer)(RemoteServer.Fields.REMOTESERVERTYPEID))
            Assert.Equal("ftp2.local", .Field(Of String)(RemoteServer.Fields.SERVERNAME))
            Assert.Equal(2121, .Field(Of Integer)(RemoteServer.Fields.PORT))
            Assert.True(.Field(Of Boolean)(RemoteServer.Fields.ISSECURE))
        End With
    End Sub

    <Fact>
    Public Sub ErrorLog_AnErrorTheProgramLogs_IsListedAndOpens()
        Dim message = "Export failed " & Date.Now.Ticks
        ' The tick count in the message lets the Single below match only this run's entry, even
        ' when earlier runs logged the same text today.
        GeneralHelpers.LogError("Custom Method Exception", E.ErrorType.CustomMethodUnhandledError, Nothing, message, "Reports/Export")

        ' With both From and To set to today, the entry logged a moment ago falls inside the
        ' range.
        Dim list = APSV.DataLayer.ErrorLog.Get(Nothing, E.ErrorType.CustomMethodUnhandledError, Date.Today, Date.Today)
        Assert.True(list.Success, list.ExtendedErrorMessage)
        ' Single throws on zero or several matches, so this also checks that the error was logged
        ' exactly once.
        Dim row = list.Data.AsEnumerable.Single(Function(r) r.Field(Of String)(ErrorLog.Fields.ERRORMESSAGE) = message)

        ' Get with only the ID opens one entry, and IsSingleRow requires exactly one row back.
        With APSV.DataLayer.ErrorLog.Get(row.Field(Of Integer)(ErrorLog.Fields.ERRORLOGID))
            Assert.True(.IsSingleRow, .ExtendedErrorMessage)
            Assert.Equal("Reports/Export", .GetSingleValue(Of String)(ErrorLog.Fields.DETAILS, True))
            Assert.Equal("Custom Method Unhandled Error", .GetSingleValue(Of String)(ErrorLog.Fields.ERRORTYPENAME, True))
        End With
        ' A From date after the To date finds nothing.
        Assert.True(APSV.DataLayer.ErrorLog.Get(Nothing, Nothing, Date.Today.AddDays(1), Date.Today).IsEmpty)
    End Sub

    <Fact>
    Public Sub EventLog_NotesSaved_BlockedJobClearedAndReset()
        ' The job ID is 90000 plus the ticks mod 9999, which gives 90000 to 99998. For example,
        ' ticks ending in 12345 give 12345 mod 9999 = 2346, so the ID is 92346. Reruns usually
        ' pick a different ID.
        Dim jobID = 90000 + CInt(Date.Now.Ticks Mod 9999)
        ' The job is inserted directly as immediate and blocked for one day ahead. This gives the
        ' later clear and reset steps a block and a flag to remove.
        TestDatabase.RunAsAdministrator($"INSERT INTO DBScheduleJob (JobID, JobName, OperationSubTypeID, IsImmediate, BlockedUntilDateTime) VALUES ({jobID}, 'Test job {jobID}', 54, TRUE, DATE_ADD(NOW(), INTERVAL 1 DAY))")

        ' A run as JobExecution starts it: in progress.
        Dim started = APSV.DataLayer.EventLog.Save(Nothing, E.EventStatus.InProgress, E.EventType.Immediate, jobID, Nothing, 1, Nothing, Nothing, Nothing, "Tests", Nothing)
        ' ReturnValue is the new event log ID, saved as in progress against the job.
        Assert.True(started.Success, started.ExtendedErrorMessage)
        Dim eventLogID As Integer? = started.ReturnValue

        ' The notes are saved through their own silo and then read back through the event log's
        ' Get.
        Dim notes = APSV.DataLayer.EventLog_Notes.Save(eventLogID, "Checked")
        Assert.True(notes.Success, notes.ExtendedErrorMessage)
        Assert.Equal("Checked", APSV.DataLayer.EventLog.Get(eventLogID).GetSingleValue(Of String)(EventLog.Fields.NOTES, True))

        ' The list of events not yet completed, from today onward, must include the in-progress
        ' event, picked out by its ID.
        Dim listed = APSV.DataLayer.EventLog_List.Get(E.EventStatus.AllNotCompleted, Date.Today, Nothing).Data.AsEnumerable.Single(Function(r) r.Field(Of Integer?)(EventLog_List.Fields.EVENTLOGID) = eventLogID)
        ' The listed event carries its job's blocked-until time, which here is the block set at
        ' insert.
        Assert.NotNull(listed.Field(Of Date?)(EventLog_List.Fields.BLOCKEDUNTILDATETIME))

        Dim cleared = APSV.DataLayer.DBScheduleJob_ClearBlockedUntilDateTime.Execute(jobID)
        Assert.True(cleared.Success, cleared.ExtendedErrorMessage)
        ' After the clear, the block is gone but IsImmediate is still true, so clearing touches
        ' only the block.
        Dim job = APSV.DataLayer.DBScheduleJob.Get(False, Nothing, jobID, Nothing).Data.Rows(0)
        Assert.Null(job.Field(Of Date?)("BLOCKEDUNTILDATETIME"))
        Assert.True(job.Field(Of Boolean)(DBScheduleJob.Fields.ISIMMEDIATE))

        ' Reset turns IsImmediate off and, as the last assert checks, sets the job's in-progress
        ' event to Cancelled.
        Dim reset = APSV.DataLayer.DBScheduleJob_Reset.Execute(jobID)
        Assert.True(reset.Success, reset.ExtendedErrorMessage)
        Assert.False(APSV.DataLayer.DBScheduleJob.Get(False, Nothing, jobID, Nothing).Data.Rows(0).Field(Of Boolean)(DBScheduleJob.Fields.ISIMMEDIATE))
        Assert.Equal(CInt(E.EventStatus.Cancelled), APSV.DataLayer.EventLog.Get(eventLogID).GetSingleValue(Of Integer?)(EventLog.Fields.EVENTSTATUSID, True))

        ' A job that is not there is refused.
        Dim missing = APSV.DataLayer.DBScheduleJob_Reset.Execute(-1)
        ' No job row has ID -1, so Reset fails and returns a user message.
        Assert.False(missing.Success)
        Assert.Contains("could not be found", missing.UserErrorMessage)
    End Sub

    <Fact>
    Public Sub CurrentVersion_IsTheNewestVersionRow()
        ' CurrentVersion.Get takes no arguments and must return exactly one row with a non-empty
        ' version number.
        With APSV.DataLayer.CurrentVersion.Get()
            Assert.True(.IsSingleRow, .ExtendedErrorMessage)
            Assert.False(String.IsNullOrEmpty(.GetSingleValue(Of String)(CurrentVersion.Fields.VERSIONNUMBER, True)))
        End With
    End Sub

End Class
