Imports System.Windows.Forms
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports OfficeOpenXml

''' <summary>
''' Service calls: the Add New Service Call and Add Engineer dialogs driven as a user drives them, the complete / close / re-open rules, and the four Excel
''' service reports filled from their templates.
''' </summary>
Partial Public Class ScreenTests

    ''' <summary>
    ''' A client with one machine on a confirmed order and an engineer, written straight into the
    ''' test database (the client, order and user screens are other areas').
    ''' </summary>
    Private Shared Function ServiceFixture() As (ClientID As Integer, MachineID As Integer, EngineerUID As Integer)
        TestDatabase.Open()
        Dim name = "Service client " & Date.Now.Ticks
        ' One batch of MySQL statements: session variables @c and @m carry the client and machine
        ' IDs between inserts, and the final SELECT returns the three new IDs separated by spaces;
        ' the tick values are digits only, so they sit inside the quoted literals as they are.
        Dim sql = $"INSERT INTO Client (ClientName) VALUES ('{name}'); SET @c = LAST_INSERT_ID();
                    INSERT INTO SalesOrder (ClientID, OrderTypeID, OrderStatusID) VALUES (@c, 1, 3);
                    INSERT INTO Machine (SalesOrderID, SerialNo) VALUES (LAST_INSERT_ID(), 'SN-{name}'); SET @m = LAST_INSERT_ID();
                    INSERT INTO DBUser (UserName, DisplayName, EmailAddress, UserRoleID, IsEngineer) VALUES ('E{Date.Now.Ticks}', 'Engineer {name}', 'engineer@mirelia.test', 1, TRUE);
                    SELECT CONCAT(@c, ' ', @m, ' ', LAST_INSERT_ID());"
        ' Splitting on spaces gives client, machine and engineer IDs, in that order.
        Dim ids = TestDatabase.RunAsAdministrator(sql).Split(" "c)
        Return (CInt(ids(0)), CInt(ids(1)), CInt(ids(2)))
    End Function

    Private Shared Function NewJob(fixture As (ClientID As Integer, MachineID As Integer, EngineerUID As Integer), jobTypeID As Integer) As Integer
        ' Saves a call of the given type for the fixture's client and machine, dated today.
        Dim saved = APSV.DataLayer.Job.Save(Nothing, Nothing, Nothing, False, False, False, Date.Today, Nothing, Nothing, fixture.MachineID,
                                            Nothing, Nothing, Nothing, "NC-7", Nothing, Nothing, Nothing, fixture.ClientID, jobTypeID, False, Nothing, Nothing)
        ' UserErrorMessage here takes two arguments, both passed as Nothing.
        Assert.True(saved.Success, saved.UserErrorMessage(Nothing, Nothing))
        Return CInt(saved.ReturnValue)
    End Function

    Private Shared Function JobRow(jobID As Integer) As DataRow
        Return APSV.DataLayer.Job.Get(jobID).Data.Rows(0)
    End Function

    <Fact>
    Public Sub JobEditor_SavesOnlyWithAMachine_ThenCopiesThePMLinesOntoThePMServiceCall()
        Dim fixture = ServiceFixture()
        ' The first step saves without a machine and is refused; the second picks the fixture's
        ' machine and saves.
        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.Job.Editor.Configuration),
                               New MIRELIA.Main.Screens.Job.Editor.SpawnParameters With {.ClientID = fixture.ClientID, .JobTypeID = 3},
            Sub(fields)
                fields.JobDateDatePicker.Value = Date.Today
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub,
            Sub(fields)
                fields.MachineIDComboBox.SelectedValue = fixture.MachineID
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, result.Result)
        ' The first click, without a machine, saved nothing; the procedure refuses it as well.
        Assert.Equal(1, APSV.DataLayer.Job_List.Get(ClientID:=fixture.ClientID).Data.Rows.Count)
        Dim refused = APSV.DataLayer.Job.Save(Nothing, Nothing, Nothing, False, False, False, Date.Today, Nothing, Nothing, Nothing,
                                              Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, fixture.ClientID, 3, False, Nothing, Nothing)
        Assert.Contains("Please select a Machine", refused.UserErrorMessage(Nothing, Nothing))
        ' The new call's ID is read from the dialog's fields after the save.
        Dim jobID = CType(result.Fields, MIRELIA.Main.Screens.Job.Editor.Fields).JobID
        ' A new call with no engineer is Unassigned.
        Assert.Equal("Unassigned", JobRow(jobID).Field(Of String)(Job.Fields.JOBSTATUSNAME))
        ' A call of type 3 gets one PM line for each member of the PMLine enumeration.
        Assert.Equal([Enum].GetValues(GetType(MIRELIA.Common.DAL.Constants.Enums.PMLine)).Length, APSV.DataLayer.JobPMService_Details.Get(jobID, Nothing, Nothing).Data.Rows.Count)
    End Sub

    <Fact>
    Public Sub ChecklistUpdate_CopiesTheCheckListOfTheCallsTypeOnce()
        Dim fixture = ServiceFixture()
        Dim installation = NewJob(fixture, 1)
        Dim demonstration = NewJob(fixture, 2)
        ' Installation runs twice and demonstration once; the second run on the installation must
        ' add nothing.
        For Each jobID In {installation, installation, demonstration}
            Assert.True(APSV.DataLayer.JobChecklist_Update.Execute(jobID).Success)
        Next
        Dim items = APSV.DataLayer.JobCheckList.Get(installation).Data
        ' Twelve items after two runs, so the second run added none.
        Assert.Equal(12, items.Rows.Count)
        Assert.Equal("Manuals", items.Rows(0).Field(Of String)(JobCheckList.Fields.CHECKLISTITEMNAME))
        ' The demonstration gets its own type's list of 14.
        Assert.Equal(14, APSV.DataLayer.JobCheckList.Get(demonstration).Data.Rows.Count)
    End Sub

    <Fact>
    Public Sub JobEngineerEditor_AddsTheEngineer_ThenCompleteCloseAndReOpenFollowTheRules()
        Dim fixture = ServiceFixture()
        Dim jobID = NewJob(fixture, 5)
        ' Completing with no engineer is refused with a message.
        Dim refused = APSV.DataLayer.Job_Complete.Execute(True, jobID)
        Assert.Contains("Please add an engineer", refused.UserErrorMessage(Nothing, Nothing))
        ' Closing is refused because the call is not complete.
        Assert.Contains("Only a complete service call can be closed", APSV.DataLayer.Job_Close.Execute(jobID).UserErrorMessage(Nothing, Nothing))

        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.JobEngineer.Editor.Configuration),
                               New MIRELIA.Main.Screens.JobEngineer.Editor.SpawnParameters With {.JobID = jobID},
            Sub(fields)
                fields.EngineerUIDComboBox.SelectedValue = fixture.EngineerUID
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)
        Assert.Equal(DialogResult.OK, result.Result)
        Assert.Equal(fixture.EngineerUID, APSV.DataLayer.JobEngineer_List.Get(jobID).Data.Rows(0).Field(Of Integer)(JobEngineer_List.Fields.ENGINEERUID))
        ' Adding the engineer moves the call from Unassigned to Assigned.
        Assert.Equal("Assigned", JobRow(jobID).Field(Of String)(Job.Fields.JOBSTATUSNAME))

        ' The rules in order: complete, then close; once closed, Complete is refused; ReOpen
        ' returns it to Complete; a second ReOpen is refused.
        Assert.True(APSV.DataLayer.Job_Complete.Execute(True, jobID).Success)
        Assert.True(APSV.DataLayer.Job_Close.Execute(jobID).Success)
        Assert.Equal("Closed", JobRow(jobID).Field(Of String)(Job.Fields.JOBSTATUSNAME))
        Assert.Contains("closed and cannot be changed", APSV.DataLayer.Job_Complete.Execute(False, jobID).UserErrorMessage(Nothing, Nothing))
        Assert.True(APSV.DataLayer.Job_ReOpen.Execute(jobID).Success)
        Assert.Equal("Complete", JobRow(jobID).Field(Of String)(Job.Fields.JOBSTATUSNAME))
        Assert.Contains("is not closed", APSV.DataLayer.Job_ReOpen.Execute(jobID).UserErrorMessage(Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub TimesheetEditor_WorksOutTheWorkTimeFromTimeInAndOut_ThenSavesTheEntry()
        Dim fixture = ServiceFixture()
        Dim jobID = NewJob(fixture, 5)
        ' The engineer is put on the call before the timesheet is opened for it.
        Assert.True(APSV.DataLayer.JobEngineer.Save(Nothing, Nothing, Nothing, fixture.EngineerUID, False, False, Nothing, jobID, Nothing).Success)
        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.Timesheet.Editor.Configuration),
                               New MIRELIA.Main.Screens.Timesheet.Editor.SpawnParameters With {.ClientID = fixture.ClientID, .MachineID = fixture.MachineID,
                                                                                               .JobID = jobID, .EngineerUID = fixture.EngineerUID},
            Sub(fields)
                ' Ticked as a user ticks them, at different moments: each box keeps the seconds of its moment but shows 08:00 and 16:45.
                Dim tick = Sub(box As Control, moment As TimeSpan)
                               ' Each time box wraps exactly one DateTimePicker; Single throws
                               ' otherwise.
                               Dim picker = box.Controls.OfType(Of DateTimePicker)().Single()
                               ' Ticked first so the picker holds a value instead of none.
                               picker.Checked = True
                               picker.Value = Date.Today.Add(moment)
                           End Sub
                tick(fields.TimeInTimeTimePicker, New TimeSpan(8, 0, 40))
                tick(fields.TimeOutTimeTimePicker, New TimeSpan(16, 45, 10))
                fields.TravelHoursTimeTimePicker.Value = New TimeSpan(1, 30, 0)
                ' The times count when the user leaves their boxes: the editor works the work time out on validating them
                ' (set alone, the work time stayed empty, Save stayed disabled and the dialog came back Cancel).
                CType(fields.TimeInTimeTimePicker, Control).FindForm().ValidateChildren()
                ' 16:45:10 − 08:00:40 would be 8:44:30, but the expected 8:45 equals 16:45 −
                ' 08:00, so the seconds are dropped before subtracting.
                Assert.Equal(New TimeSpan(8, 45, 0), fields.WorkHoursTimeTimePicker.Value)
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, result.Result)
        ' The client is new, so the day's first entry for it is the one the dialog saved.
        Dim entry = APSV.DataLayer.TimesheetList.Get(Date.Today, Date.Today, fixture.ClientID).Data.Rows(0)
        ' Work and travel times come back as hours:minutes text.
        Assert.Equal("8:45", entry.Field(Of String)(TimesheetList.Fields.WORKHOURSTEXT))
        Assert.Equal("1:30", entry.Field(Of String)(TimesheetList.Fields.TRAVELHOURSTEXT))
    End Sub

    <Fact>
    Public Sub ServiceReports_FillEachOfTheFourTemplatesWithTheCallsValues()
        Dim fixture = ServiceFixture()
        ' The templates are in the screens project, five folders above the test binaries.
        Dim templates = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "002_MIRELIAMainScreens", "src", "Main", "Custom", "ReportTemplates")
        ' Each tuple is job type, template file, and the row and column of the job number cell;
        ' the customer name sits in that row at column 3 for type 5 and column 5 otherwise; type 4
        ' checks fixed cells, so its zeros go unused.
        For Each report In {(1, "Mirelia Installation Report.xltx", 10, 15), (2, "Mirelia Demonstration Report.xltx", 10, 15),
                            (4, "MireLia PM Service Report.xltx", 0, 0), (5, "Mirelia Service Report.xltx", 9, 12)}
            Dim jobID = NewJob(fixture, report.Item1)
            ' The engineer is added with notes and today's date before the report is issued.
            Assert.True(APSV.DataLayer.JobEngineer.Save(Nothing, Nothing, "All well", fixture.EngineerUID, True, True, Nothing, jobID, Date.Today).Success)
            If report.Item1 = 4 Then
                ' The PM lines copied onto the call; the right block's turret Operation / noise / vibration line (22, at K24) checked and cleaned.
                Assert.True(APSV.DataLayer.PMAction_Update.Execute(JobID:=jobID).Success)
                ' Its PMActionID picks out the action that the next call marks checked/adjusted
                ' and cleaned, but not replaced.
                Dim pmActionID = APSV.DataLayer.JobPMService_Details.Get(jobID, 22, 6).Data.Rows(0).Field(Of Integer)(JobPMService_Details.Fields.PMACTIONID)
                Assert.True(APSV.DataLayer.PMAction_Update.Execute(IsCheckAdjust:=True, IsClean:=True, JobID:=jobID, PMActionID:=pmActionID).Success)
            End If
            If report.Item1 = 5 Then
                ' An action of 50 lines: 22 on the first page, 21 on a continuation sheet, the rest on a third.
                TestDatabase.RunAsAdministrator($"INSERT INTO IssueAction (JobID, ActionDetails) VALUES ({jobID}, '{String.Join("\r\n", Enumerable.Range(1, 50).Select(Function(n) "L" & n))}');")
            End If
            ' Issuing has to succeed before the call's full details, which the report filler
            ' reads, are fetched.
            Assert.True(APSV.DataLayer.Job_IssueReport.Execute(fixture.EngineerUID, jobID).Success)
            Dim row = APSV.DataLayer.Job_FullDetails.Get(fixture.EngineerUID, jobID).Data.Rows(0)
            Dim output = IO.Path.Combine(IO.Path.GetTempPath(), $"service-report-{jobID}.xlsx")
            ' The output workbook is created from the template; nothing reaches the file until
            ' Save.
            Using package As New ExcelPackage(New IO.FileInfo(output), New IO.FileInfo(IO.Path.Combine(templates, report.Item2)))
                Dim sheet = package.Workbook.Worksheets(1)
                ' Types 4 and 5 also get the workbook, since they can add sheets, such as the
                ' continuation sheets checked below.
                Select Case report.Item1
                    Case 1 : CustomJobHelper.CreateInstallationReport(sheet, row, jobID, fixture.EngineerUID)
                    Case 2 : CustomJobHelper.CreateDemonstrationReport(sheet, row, jobID, fixture.EngineerUID)
                    Case 4 : CustomJobHelper.CreatePmServiceReport(package.Workbook, sheet, row, jobID, fixture.EngineerUID)
                    Case 5 : CustomJobHelper.CreateServiceReport(package.Workbook, sheet, row, jobID, fixture.EngineerUID)
                End Select
                package.Save()
            End Using
            ' The file is opened again so the checks see what was saved, not the package held in
            ' memory.
            Using written As New ExcelPackage(New IO.FileInfo(output))
                Dim sheet = written.Workbook.Worksheets(1)
                Dim fullJobNumber = row.Field(Of String)(Job_FullDetails.Fields.FULLJOBNUMBER)
                If report.Item1 = 4 Then
                    Assert.StartsWith("Customer: Service client", CStr(sheet.Cells("A9").Value))
                    ' The first 33 characters are "Engineer: " (10) followed by "Engineer Service
                    ' client" (23), the start of the fixture engineer's display name.
                    Assert.Equal("Engineer: Engineer Service client", CStr(sheet.Cells("J12").Value).Substring(0, 33))
                    ' Each mark beside its line's name and under its column's heading.
                    Assert.Equal({"Turret / Table / ATC / Mag", "Operation / noise / vibration", "X", "X", Nothing},
                                 {sheet.Cells("J23").Value, sheet.Cells("J24").Value, sheet.Cells("K24").Value, sheet.Cells("M24").Value, sheet.Cells("O24").Value})
                    Assert.Equal({"Check / adjust", "Clean", "Replace"}, {sheet.Cells("K14").Value, sheet.Cells("M14").Value, sheet.Cells("O14").Value})
                Else
                    Assert.StartsWith("Service client", CStr(sheet.Cells(report.Item3, If(report.Item1 = 5, 3, 5)).Value))
                    Assert.Equal(fullJobNumber, CStr(sheet.Cells(report.Item3, report.Item4).Value))
                    If report.Item1 = 5 Then
                        Dim pages = written.Workbook.Worksheets
                        ' Page 1 holds L1 to L22 in B19 to B40 with the note at B41; page 2 has
                        ' its heading at B19 and L23 to L43 from B20; page 3 starts at L44.
                        Assert.Equal({"2. L1", "... continued overleaf ...", "- Continuation sheet 2 -", "L23", "... continued overleaf ...", "- Continuation sheet 3 -", "L44"},
                                     {sheet.Cells("B19").Value, sheet.Cells("B41").Value, pages(2).Cells("B19").Value, pages(2).Cells("B20").Value, pages(2).Cells("B41").Value, pages(3).Cells("B19").Value, pages(3).Cells("B20").Value})
                    End If
                End If
            End Using
            ' Each report's temporary workbook is deleted once checked.
            IO.File.Delete(output)
        Next
    End Sub

End Class
