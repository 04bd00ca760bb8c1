Imports System.Data.SqlClient
Imports System.Reflection
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Framework

''' <summary>
''' How a read (CacheItem) and a write (ProcResult) classify the SQL errors the server can raise,
''' including those the SQL Server stand-in never raises (a timeout is error -2 on SQL Server).
''' </summary>
Public Class FinaliseTests

    ''' <summary>A SqlException as Mono's SqlClient builds it from the server's error token.</summary>
    Private Shared Function NewSqlException(number As Integer, message As String) As SqlException
        ' SqlError has no public constructor. The lookup picks the single non-public constructor
        ' with nine parameters, and Single throws if there is none or more than one, so a change
        ' in the client library fails here rather than in the assertions.
        Const flags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim sqlError = GetType(SqlError).GetConstructors(flags).Single(Function(constructor) constructor.GetParameters().Length = 9).Invoke({number, CByte(1), CByte(16), "server", message, "usp_Test", 1, 0UI, Nothing})
        ' The second argument True lets Activator use SqlErrorCollection's non-public
        ' parameterless constructor.
        Dim errors = Activator.CreateInstance(GetType(SqlErrorCollection), True)
        GetType(SqlErrorCollection).GetMethod("Add", flags).Invoke(errors, {sqlError})
        ' CreateException is the non-public static factory that builds a SqlException from an
        ' error collection and a server version string.
        Dim create = GetType(SqlException).GetMethod("CreateException", BindingFlags.NonPublic Or BindingFlags.Static, Nothing, {GetType(SqlErrorCollection), GetType(String)}, Nothing)
        Return DirectCast(create.Invoke(Nothing, {errors, "7.4"}), SqlException)
    End Function

    ''' <summary>
    ''' Calls the private Finalise with each parameter's declared default and puts the exception in
    ''' the fifth slot. This only works while all of Finalise's parameters are optional and the
    ''' fifth is the SqlException.
    ''' </summary>
    Private Shared Sub Finalise(result As Object, sqlException As SqlException)
        Dim finaliseMethod = result.GetType().GetMethod("Finalise", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim arguments = finaliseMethod.GetParameters().Select(Function(parameter) parameter.DefaultValue).ToArray()
        arguments(4) = sqlException
        finaliseMethod.Invoke(result, arguments)
    End Sub

    ''' <summary>
    ''' Number 50000 is classed by its message: a leading "*" marks it as validation, while without
    ''' the mark it is a plain SQL exception. Number -2 is classed as a timeout whatever the message
    ''' says.
    ''' </summary>
    <Theory>
    <InlineData(50000, "*Please enter a Part Description.", ErrorType.SQLValidation)>
    <InlineData(50000, "A message without the validation mark.", ErrorType.SQLException)>
    <InlineData(-2, "Execution Timeout Expired.", ErrorType.SQLTimeout)>
    Public Sub Finalise_ClassifiesSqlErrors(number As Integer, message As String, expected As ErrorType)
        ' The read side uses a Part CacheItem. A failed read must report an error and leave no
        ' rows.
        Dim read As New MIRELIA.Common.DAL.Silos.Part.CacheItem(1) With {.ProcName = "usp_GetPart"}
        Finalise(read, NewSqlException(number, message))
        Assert.False(read.Success)
        Assert.Equal(expected, read.ErrorType)
        Assert.Equal(0, read.RowCount)

        Dim write As New ProcResult With {.ProcName = "usp_SavePart"}
        Finalise(write, NewSqlException(number, message))
        Assert.False(write.Success)
        Assert.Equal(expected, write.ErrorType)
        ' IsNotValidation is True for every case except the validation one.
        Assert.Equal(expected <> ErrorType.SQLValidation, write.IsNotValidation)
    End Sub

End Class
