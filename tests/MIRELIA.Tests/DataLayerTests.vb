Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers

''' <summary>The data layer's silos against the database, through the SQL Server stand-in.</summary>
Public Class DataLayerTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so the test database is opened
    ''' again before each Fact runs.
    ''' </summary>
    Public Sub New()
        TestDatabase.Open()
    End Sub

    ''' <summary>
    ''' Keeps the last eight digits of the clock's ticks, so a ticks value ending in 0012345678
    ''' gives "T12345678". The code is distinct enough across runs that a search by it finds only
    ''' the part the test saved.
    ''' </summary>
    Private Shared Function NewCode() As String
        Return "T" & (Date.Now.Ticks Mod 100000000).ToString
    End Function

    <Fact>
    Public Sub Part_SaveGetListSearchDelete_RoundTrip()
        Dim code = NewCode()
        ' Passing Nothing as the fourth argument makes this an insert. ReturnValue carries the new
        ' part's ID, which must be positive.
        Dim save = APSV.DataLayer.Part.Save(1, code, "Spindle bearing", Nothing, "Bearing " & code, "Fits the Mk2 head", True)
        Assert.True(save.Success, save.ExtendedErrorMessage)
        Dim partID As Integer? = save.ReturnValue
        Assert.True(partID > 0)

        ' A fresh save has no cached entry yet, so this Get reads the row from the database and
        ' must return exactly one row.
        With APSV.DataLayer.Part.Get(partID)
            Assert.True(.IsSingleRow, .ExtendedErrorMessage)
            Dim row = .Data.Rows(0)
            Assert.Equal(partID, row.Field(Of Integer?)(Part.Fields.PARTID))
            Assert.Equal("Bearing " & code, row.Field(Of String)(Part.Fields.PARTNAME))
            Assert.Equal(1, row.Field(Of Integer?)(Part.Fields.ORDERTYPEID))
            Assert.True(row.Field(Of Boolean)(Part.Fields.ISACTIVE))
        End With

        ' Searching the list by the unique code must find only this part. Part_Search finds the
        ' same part by its ID.
        Assert.Equal(1, APSV.DataLayer.Part_List.Get(DBSearchText:=code).RowCount)
        Assert.Equal(1, APSV.DataLayer.Part_Search.Get(PartID:=partID).RowCount)

        Dim delete = APSV.DataLayer.Part.Delete(partID)
        Assert.True(delete.Success, delete.ExtendedErrorMessage)
        ' Get answers from cache, as the cache test below shows. For Get to come back empty,
        ' Delete must also expire the cached entry for this ID.
        Assert.True(APSV.DataLayer.Part.Get(partID).IsEmpty)
        Assert.Equal(0, APSV.DataLayer.Part_List.Get(DBSearchText:=code).RowCount)
    End Sub

    <Fact>
    Public Sub Part_SaveWithoutDescription_IsSQLValidation()
        ' A description of a single space is refused by the procedure itself. The failure is
        ' classed as SQL validation rather than as a SQL exception, so IsNotValidation is False.
        Dim save = APSV.DataLayer.Part.Save(1, NewCode(), Nothing, Nothing, " ", Nothing, True)
        Assert.False(save.Success)
        Assert.Equal(Enums.ErrorType.SQLValidation, save.ErrorType)
        Assert.False(save.IsNotValidation)
        Assert.Contains("Please enter a Part Description", save.UserErrorMessage(Nothing))
    End Sub

    <Fact>
    Public Sub Part_Get_AnswersFromCacheUntilSaveExpiresIt()
        Dim code = NewCode()
        ' This inserts part 2 with no existing ID and takes its new ID straight from ReturnValue.
        Dim partID As Integer? = APSV.DataLayer.Part.Save(2, code, Nothing, Nothing, "Chuck " & code, Nothing, True).ReturnValue
        Dim first = APSV.DataLayer.Part.Get(partID)
        ' Assert.Same checks that the second Get hands back the very same object, so it came from
        ' the cache and not from a new read.
        Assert.Same(first, APSV.DataLayer.Part.Get(partID))
        ' usp_GetPart's CACHEEXPIRYMINS is 900: fifteen hours.
        Assert.InRange(first.ExpiryDateTime, Date.Now.AddMinutes(899), Date.Now.AddMinutes(900))

        ' Passing partID as the fourth argument updates the existing part. The save expires the
        ' cached Get, so the next Get builds a new object with the new name.
        Assert.True(APSV.DataLayer.Part.Save(2, code, Nothing, partID, "Collet chuck " & code, Nothing, True).Success)
        Dim afterSave = APSV.DataLayer.Part.Get(partID)
        Assert.NotSame(first, afterSave)
        Assert.Equal("Collet chuck " & code, afterSave.Data.Rows(0).Field(Of String)(Part.Fields.PARTNAME))
        ' The delete is only cleanup, so its result is not checked.
        APSV.DataLayer.Part.Delete(partID)
    End Sub

    <Fact>
    Public Sub Permissions_AdministratorRole_HasFullAccessToEveryGroup()
        ' Role 1 is expected to get exactly 20 permission rows, and every one of them must read
        ' "Full Access".
        With APSV.DataLayer.Permissions.Get(1)
            Assert.True(.Success, .ExtendedErrorMessage)
            Assert.Equal(20, .RowCount)
            Assert.All(.Data.AsEnumerable, Sub(row) Assert.Equal("Full Access", row.Field(Of String)(Permissions.Fields.PERMISSIONTYPENAME)))
        End With
    End Sub

    <Fact>
    Public Sub Get_Failures_AreClassifiedByCause()
        ' A database without usp_GetClient: SQL Server's error 2812.
        Dim noProcedures = TestDatabase.Credentials()
        ' Pointing the credentials at information_schema leaves the same server reachable but
        ' without the procedure. The error is flagged as procedure-not-found and classed as a
        ' SQLException.
        noProcedures.Database = "information_schema"
        With New Client.API(noProcedures).Get(ClientID:=1)
            Assert.False(.Success)
            Assert.True(.IsProcedureNotFound)
            Assert.Equal(Enums.ErrorType.SQLException, .ErrorType)
        End With
        ' No server on the port: the connection's failure is a DAL error, and is not cached.
        Dim unreachable = TestDatabase.Credentials()
        unreachable.Server = "127.0.0.1,1"
        Dim partSilo As New Part.API(unreachable)
        With partSilo.Get(1)
            Assert.False(.Success)
            Assert.Equal(Enums.ErrorType.DALError, .ErrorType)
        End With
        ' A failed Get leaves nothing in the cache, so the next Get for the same ID tries the
        ' database again.
        Assert.False(partSilo.CacheExists(1))
    End Sub

    <Fact>
    Public Sub DBUserPassword_Save_KeepsThePasswordOutOfTheLogText()
        ' ParameterText must still succeed in recording the call while leaving the password value
        ' out.
        Dim result = APSV.DataLayer.DBUserPassword.Save(1, "Mirelia1!", Nothing)
        Assert.True(result.Success, result.ExtendedErrorMessage)
        Assert.DoesNotContain("Mirelia1!", result.ParameterText)
    End Sub

    <Fact>
    Public Sub OpenConn_WrongPassword_Fails()
        ' The credentials overload takes a password, here one that does not match. OpenConn
        ' reports the failure by returning False and filling ConnectionError.
        Dim credentials = TestDatabase.Credentials("not the password")
        Dim dataLayer As New AppDBService(credentials)
        Assert.False(dataLayer.OpenConn(credentials.Server, credentials.Database, credentials.UserName, credentials.Password))
        Assert.False(String.IsNullOrEmpty(dataLayer.DBConnection.ConnectionError))
    End Sub

End Class
