Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports MIRELIA.Common.DAL
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Global.MIRELIA.Common.Helpers

    ''' <summary>
    ''' Nothing in this module keeps state except the per-thread flag that LogError uses to guard
    ''' against re-entry.
    ''' </summary>
    Public Module GeneralHelpers

#Region " Comparisons "

        ''' <summary>
        ''' Compares two filter values of a cache key: Nothing matches only Nothing, and strings
        ''' match case-sensitively. (Typed, so that a bare ExactMatch(a, b) inside a class is not
        ''' taken as Me.ExactMatch.)
        ''' </summary>
        <Extension>
        Public Function ExactMatch(Of T As Structure)(value As T?, other As T?) As Boolean
            ' A Nothing nullable boxes to Nothing, so Nothing equals only Nothing, and two values
            ' compare with their own Equals: ExactMatch(CType(5, Integer?), 5) is True and
            ' ExactMatch(Nothing, 5) is False.
            Return Object.Equals(value, other)
        End Function

        ''' <summary>
        ''' A Boolean can never be Nothing, so plain equality is enough.
        ''' </summary>
        <Extension>
        Public Function ExactMatch(value As Boolean, other As Boolean) As Boolean
            Return value = other
        End Function

        <Extension>
        Public Function ExactMatch(value As String, other As String) As Boolean
            ' The shared String.Equals compares ordinally: "A" does not match "a", and an empty
            ' string does not match Nothing.
            Return String.Equals(value, other)
        End Function

        ''' <summary>
        ''' How many of the flags are True.
        ''' </summary>
        Public Function BoolCount(ParamArray flags As Boolean()) As Integer
            ' A call with no arguments passes an empty array, giving 0; BoolCount(True, False,
            ' True) gives 2.
            Return flags.Count(Function(flag) flag)
        End Function

        Public Function Space(count As Integer) As String
            ' Space(3) gives three blanks and Space(0) an empty string; a negative count makes the
            ' String constructor throw ArgumentOutOfRangeException.
            Return New String(" "c, count)
        End Function

#End Region

#Region " DataTables "

        <Extension>
        Public Function IsEmpty(table As DataTable) As Boolean
            ' A missing table counts as empty, so callers need no separate Nothing check.
            Return table Is Nothing OrElse table.Rows.Count = 0
        End Function

        ''' <summary>
        ''' This is not marked Extension, so it is called as IsNotEmpty(table); a Nothing table
        ''' gives False.
        ''' </summary>
        Public Function IsNotEmpty(table As DataTable) As Boolean
            Return Not IsEmpty(table)
        End Function

        Public Function IsSingleRow(table As DataTable) As Boolean
            ' True only for exactly one row; Nothing, no rows or two or more rows all give False.
            Return table IsNot Nothing AndAlso table.Rows.Count = 1
        End Function

        ''' <summary>
        ''' Row index of the table, or Nothing when there is no table or no such row.
        ''' </summary>
        Public Function SafeRows(table As DataTable, index As Integer) As DataRow
            ' Out-of-range indexes give Nothing instead of letting the row indexer throw: with 3
            ' rows, both index 3 and index -1 return Nothing.
            If table Is Nothing OrElse index < 0 OrElse index >= table.Rows.Count Then Return Nothing
            Return table.Rows(index)
        End Function

        ''' <summary>
        ''' The rows of the table whose column equals the value, as a new table (Nothing without a
        ''' table).
        ''' </summary>
        Public Function Filter(table As DataTable, columnName As String, value As Object) As DataTable
            If table Is Nothing Then Return Nothing
            ' Clone copies the columns but no rows, so the result has the source's schema.
            Dim result As DataTable = table.Clone()
            For Each row As DataRow In table.Rows
                ' AndAlso removes DBNull cells and a Nothing value before the late-bound = runs,
                ' so neither is ever compared; a Nothing value therefore matches no row.
                If Not IsDBNull(row(columnName)) AndAlso value IsNot Nothing AndAlso row(columnName) = value Then
                    ' ImportRow copies the row's values into the result, leaving the source table
                    ' unchanged.
                    result.ImportRow(row)
                End If
            Next
            ' When a table was given but no row matched, this is an empty table with the same
            ' columns, never Nothing.
            Return result
        End Function

#End Region

#Region " Error Log "

        ''' <summary>
        ''' Each thread has its own copy of this flag. A LogError call made while the same thread is
        ''' writing a log returns at once, and other threads still log.
        ''' </summary>
        <ThreadStatic>
        Private _isLogging As Boolean

        ''' <summary>
        ''' Writes one error or performance record through usp_System_SaveErrorLog on the data
        ''' layer's database. It never throws, and a write that fails (or anything logged while a
        ''' write is under way) is not logged again. The log keeps no column for the last three
        ''' arguments, which every caller leaves empty.
        ''' </summary>
        Public Sub LogError(eventName As String,
                            errorTypeID As Integer,
                            Optional userErrorMessage As String = Nothing,
                            Optional errorMessage As String = Nothing,
                            Optional details As String = Nothing,
                            Optional exception As Exception = Nothing,
                            Optional errorNumber As Integer? = Nothing,
                            Optional rowCount As Integer? = Nothing,
                            Optional executionTime As Integer? = Nothing,
                            Optional parameterText As String = Nothing,
                            Optional webUserName As String = Nothing,
                            Optional fileName As String = Nothing,
                            Optional methodName As String = Nothing,
                            Optional screenName As String = Nothing)

            ' If there is no data layer or no connection, the credentials are Nothing and the call
            ' returns quietly.
            Dim appDbCredentials As AppDBCredentials = APSV.DataLayer?.DBConnection?.AppDbCredentials
            If _isLogging OrElse appDbCredentials Is Nothing Then Return

            ' The flag is set before anything can fail, so the Finally block always resets it.
            _isLogging = True
            ' A separate Connection is opened with the data layer's credentials just for this
            ' write.
            Dim dbconn As New Connection
            Try
                If Not dbconn.OpenConn(appDbCredentials.Server, appDbCredentials.Database, appDbCredentials.UserName, appDbCredentials.Password) Then
                    ' A failed open becomes an exception, so it ends up in the Catch and gets only
                    ' a trace line.
                    Throw New Exception(dbconn.ConnectionError)
                End If
                ' The timeout comes from the data layer's setting for this procedure.
                Using cmd As New SqlCommand With {.Connection = dbconn.Conn, .CommandType = CommandType.StoredProcedure, .CommandText = "usp_System_SaveErrorLog",
                                                  .CommandTimeout = APSV.DataLayer.GetQueryTimeout(DBProcData.usp_System_SaveErrorLog)}
                    ' ErrorLogID is sent with no value, and its output is not read here.
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("ErrorLogID", SqlDbType.Int, ParameterDirection.InputOutput))
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("EventName", SqlDbType.VarChar, ParameterDirection.Input, eventName))
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("ErrorTypeID", SqlDbType.Int, ParameterDirection.Input, errorTypeID))
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("UserErrorMessage", SqlDbType.VarChar, ParameterDirection.Input, userErrorMessage))
                    ' An explicit message takes precedence; otherwise the exception's Message is
                    ' used, and with neither the parameter is Nothing.
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("ErrorMessage", SqlDbType.VarChar, ParameterDirection.Input, If(errorMessage, exception?.Message)))
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("Details", SqlDbType.VarChar, ParameterDirection.Input, details))
                    ' ToString includes the exception type and stack trace, which Message does not
                    ' have.
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("ExceptionText", SqlDbType.VarChar, ParameterDirection.Input, exception?.ToString()))
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("ErrorNumber", SqlDbType.Int, ParameterDirection.Input, errorNumber))
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("RowCount", SqlDbType.Int, ParameterDirection.Input, rowCount))
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("ExecutionTime", SqlDbType.Int, ParameterDirection.Input, executionTime))
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("ParameterText", SqlDbType.VarChar, ParameterDirection.Input, parameterText))
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("WebUserName", SqlDbType.VarChar, ParameterDirection.Input, webUserName))
                    ' The machine name and process ID record where the entry came from.
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("MachineName", SqlDbType.VarChar, ParameterDirection.Input, Environment.MachineName))
                    cmd.Parameters.Add(ParameterHelper.CreateParameter("ProcessID", SqlDbType.Int, ParameterDirection.Input, Process.GetCurrentProcess().Id))
                    cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                ' A failure is only traced and never rethrown, so logging cannot break its caller.
                Trace.WriteLine($"{AN_ERROR_OCCURRED_WHILE} writing the error log for '{eventName}': {ex.Message}")
            Finally
                dbconn.CloseConn()
                dbconn.Dispose()
                ' Clearing the flag lets later calls on this thread log again.
                _isLogging = False
            End Try
        End Sub

#End Region

    End Module

End Namespace
