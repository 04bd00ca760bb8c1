Imports System.Windows.Forms
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers

''' <summary>
''' Issues and their actions: the Add Issue and Action dialogs driven as a user drives them, and
''' the close, re-open, list filter and delete rules the issue screens rest on.
''' </summary>
Partial Public Class ScreenTests

    ''' <summary>
    ''' A client with one machine on a confirmed order, written straight into the test database (the client
    ''' and machine screens are other areas'); returns the client's and the machine's IDs.
    ''' </summary>
    Private Shared Function IssueFixture() As (ClientID As Integer, MachineID As Integer)
        ' The client's ID is kept in the session variable @c because each later insert overwrites
        ' LAST_INSERT_ID(). The final SELECT returns the client ID and the machine ID joined by
        ' one space. Order status 3 is the confirmed status the summary describes.
        TestDatabase.Open()
        Dim name = "Issue client " & Date.Now.Ticks
        Dim sql = $"INSERT INTO Client (ClientName) VALUES ('{name}'); SET @c = LAST_INSERT_ID();
                    INSERT INTO SalesOrder (ClientID, OrderTypeID, OrderStatusID) VALUES (@c, 1, 3);
                    INSERT INTO Machine (SalesOrderID, SerialNo) VALUES (LAST_INSERT_ID(), 'SN-{name}');
                    SELECT CONCAT(@c, ' ', LAST_INSERT_ID());"
        ' A returned text of "41 57" splits into client 41 and machine 57.
        Dim ids = TestDatabase.RunAsAdministrator(sql).Split(" "c)
        Return (CInt(ids(0)), CInt(ids(1)))
    End Function

    ''' <summary>
    ''' Rows(0) throws when Get finds no issue, so this helper suits only issues that are known to
    ''' exist.
    ''' </summary>
    Private Shared Function IssueRow(issueID As Integer?) As DataRow
        Return APSV.DataLayer.Issue.Get(issueID).Data.Rows(0)
    End Function

    <Fact>
    Public Sub IssueEditor_RefusesAnEmptyTitle_ThenSavesTheIssueWithTheNextNumber()
        Dim fixture = IssueFixture()
        ' The first pass saves with a blank title, which the editor refuses with a message
        ' recorded in _messages. The second pass, on the still-open dialog, fills in the title and
        ' saves, so the dialog ends with OK.
        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.Issue.Editor.Configuration),
                               New MIRELIA.Main.Screens.Issue.Editor.SpawnParameters With {.ClientID = fixture.ClientID},
            Sub(fields)
                fields.MachineIDComboBox.SelectedValue = fixture.MachineID
                fields.IssueTitleTextBox.Value = " "
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub,
            Sub(fields)
                fields.IssueTitleTextBox.Value = "Spindle noise"
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, result.Result)
        Assert.Contains(_messages, Function(message) message.Contains("Please enter an Issue Title"))
        ' IssueID is read back from the editor's fields after the save.
        Dim saved = IssueRow(CType(result.Fields, MIRELIA.Main.Screens.Issue.Editor.Fields).IssueID)
        Assert.Equal(fixture.MachineID, saved.Field(Of Integer)(Issue.Fields.MACHINEID))
        Assert.Equal(fixture.ClientID, saved.Field(Of Integer)(Issue.Fields.CLIENTID))
        Assert.Equal("Open", saved.Field(Of String)(Issue.Fields.ISSUESTATUSNAME))
        ' Judging by the priority filter test below, the first argument is the issue's priority
        ' ID. The next issue must take the previous issue number plus one.
        Dim second = APSV.DataLayer.Issue.Save(3, Nothing, Nothing, Nothing, "Coolant leak", fixture.MachineID)
        Assert.Equal(saved.Field(Of Integer)(Issue.Fields.ISSUENUMBER) + 1, IssueRow(second.ReturnValue).Field(Of Integer)(Issue.Fields.ISSUENUMBER))
    End Sub

    <Fact>
    Public Sub ActionEditor_WithCloseIssueTicked_SavesTheActionAndClosesTheIssue()
        Dim fixture = IssueFixture()
        ' This seeds an issue with priority 2 for the action editor to act on.
        Dim issueID As Integer? = APSV.DataLayer.Issue.Save(2, Nothing, Nothing, Nothing, "Axis alarm", fixture.MachineID).ReturnValue
        Dim result = RunDialog(GetType(MIRELIA.Main.Screens.IssueAction.Editor.Configuration),
                               New MIRELIA.Main.Screens.IssueAction.Editor.SpawnParameters With {.IssueID = issueID},
            Sub(fields)
                fields.ActionDetailsTextBox.Value = "Encoder cable replaced"
                ' Ticking Close Issue makes the same save close the issue as well. The issue is
                ' then marked complete with today's date and the logged-in user, Administrator.
                fields.Close_IssueCheckBox.IsChecked = True
                fields.MainSaveButton.ButtonControl.PerformClick()
            End Sub)

        Assert.Equal(DialogResult.OK, result.Result)
        Dim actions = APSV.DataLayer.IssueAction_List.Get(IssueID:=issueID).Data
        Assert.Equal("Encoder cable replaced", actions.Rows.Cast(Of DataRow).Single().Field(Of String)(IssueAction_List.Fields.SHORTACTIONDETAILS))
        Dim closed = IssueRow(issueID)
        Assert.True(closed.Field(Of Boolean)(Issue.Fields.ISCOMPLETE))
        Assert.Equal(Date.Today, closed.Field(Of Date)(Issue.Fields.COMPLETEDDATE))
        Assert.Equal("Administrator", closed.Field(Of String)(Issue.Fields.COMPLETEDBYUSERDISPLAYNAME))
    End Sub

    <Fact>
    Public Sub CloseAndReOpen_SetAndClearTheStatusAndCloseDate_AndTheListFiltersByStatusAndPriority()
        Dim fixture = IssueFixture()
        Dim closedID As Integer? = APSV.DataLayer.Issue.Save(1, Nothing, Nothing, Nothing, "Door switch", fixture.MachineID).ReturnValue
        Dim openID As Integer? = APSV.DataLayer.Issue.Save(4, Nothing, Nothing, Nothing, "Chip conveyor", fixture.MachineID).ReturnValue
        ' The first close succeeds. A second close of the same issue is refused with an "already
        ' closed" message.
        Assert.True(APSV.DataLayer.Issue_Close.Execute(closedID).Success)

        Dim again = APSV.DataLayer.Issue_Close.Execute(closedID)
        Assert.False(again.Success)
        Assert.Contains("already closed", again.UserErrorMessage(Nothing, Nothing))

        ' Filtering by the fixture's own client limits the list to the two issues made here. The
        ' lambda then narrows by status and by priority and returns the matching issue IDs.
        Dim ids = Function(statusID As Integer?, priorityID As Integer?) APSV.DataLayer.Issue_List.Get(ActionPriorityID:=priorityID, ClientID:=fixture.ClientID, FilterIssueStatusID:=statusID).Data.Rows.Cast(Of DataRow).Select(Function(row) row.Field(Of Integer)(Issue_List.Fields.ISSUEID)).ToList()
        ' AllExceptComplete returns only the open issue. Complete returns only the closed one.
        ' Priority 1 returns the closed one, because it was saved with priority 1 and the other
        ' with 4.
        Assert.Equal({openID.Value}, ids(MIRELIA.Common.DAL.Constants.Enums.IssueStatus.AllExceptComplete, Nothing))
        Assert.Equal({closedID.Value}, ids(MIRELIA.Common.DAL.Constants.Enums.IssueStatus.Complete, Nothing))
        Assert.Equal({closedID.Value}, ids(Nothing, 1))

        ' Re-opening sets the status back to Open and clears both the completion date and the
        ' completing user.
        Assert.True(APSV.DataLayer.Issue_ReOpen.Execute(closedID).Success)
        Dim reopened = IssueRow(closedID)
        Assert.True(reopened.Field(Of Boolean)(Issue.Fields.ISNOTCOMPLETE))
        Assert.Equal("Open", reopened.Field(Of String)(Issue.Fields.ISSUESTATUSNAME))
        Assert.Null(reopened.Field(Of Date?)(Issue.Fields.COMPLETEDDATE))
        Assert.Null(reopened.Field(Of String)(Issue.Fields.COMPLETEDBYUSERDISPLAYNAME))
        ' After the re-open, the client has no complete issues left.
        Assert.Empty(ids(MIRELIA.Common.DAL.Constants.Enums.IssueStatus.Complete, Nothing))
    End Sub

    <Fact>
    Public Sub DeleteIssue_RemovesTheIssueWithItsActions()
        Dim fixture = IssueFixture()
        Dim issueID As Integer? = APSV.DataLayer.Issue.Save(3, Nothing, Nothing, Nothing, "Hydraulic leak", fixture.MachineID).ReturnValue
        ' The issue ID is passed as the fourth argument. Adding an action moves the issue from
        ' Open to "In Progress".
        Assert.True(APSV.DataLayer.IssueAction.Save("Seal ordered", Nothing, Nothing, issueID, Nothing).Success)
        Assert.Equal("In Progress", IssueRow(issueID).Field(Of String)(Issue.Fields.ISSUESTATUSNAME))

        ' Deleting the issue must also remove its actions, so the action list for that ID comes
        ' back empty.
        Assert.True(APSV.DataLayer.Issue.Delete(issueID).Success)
        Assert.Equal(0, APSV.DataLayer.Issue.Get(issueID).Data.Rows.Count)
        Assert.Equal(0, APSV.DataLayer.IssueAction_List.Get(IssueID:=issueID).Data.Rows.Count)
    End Sub

End Class
