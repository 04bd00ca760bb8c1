' Runs the issue re-open stored procedure for one issue and reports the outcome as a ProcResult
' instead of throwing. Execute opens its own connection and collects the server's info messages
' into a buffer through Proc_InfoMessage. It records success or the caught error through Finalise.
' Whether or not the call succeeded, it then clears the caches that CacheExpiry lists before
' closing the connection, and the DAL hourglass callbacks bracket the whole call.
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text

Namespace Silos.Issue_ReOpen
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)    ' we use this as it is thread safe 
    Friend Property CacheName As String = "Issue_ReOpen"

    ''' <summary>
    ''' True only when exactly one cached item has the id; no match and duplicates both give False.
    ''' </summary>
    Public Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ByVal IssueID As Integer? = Nothing) As Framework.ProcResult
        Dim params As New List(Of SqlParameter)

        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = Date.Now()
        Dim result As ProcResult

        Try
            params.Add(ParameterHelper.CreateParameter("IssueID", SqlDbType.Int, ParameterDirection.Input, IssueID))

            result = New ProcResult With {.ProcName = "usp_ProcessIssue_ReOpen", .RootName = "Issue_ReOpen", .Parameters = params, .ProcType = Enums.ProcType.PROCESS}

            APSV.ShowDALHourGlass?.Invoke()

            Dim connection As New Connection
            Dim cmd As New SqlCommand
            Dim start As Long = Date.Now.Ticks

            ' Replaced on each call, and the handler appends to whichever buffer this field holds,
            ' so the messages attached to a result are those of the latest call.
            _infoMessage = New StringBuilder      '// used to write the proc info into
            Try

                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(connection.ConnectionError)
                End If

                With cmd
                    .Connection = connection.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2306)
                    .CommandText = result.ProcName
                    .Parameters.AddRange(params.ToArray)

                    ' Attached before execution so messages raised during the procedure are
                    ' caught, and detached in Finally so the handler does not outlive the call.
                    AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                    .ExecuteNonQuery()

                    result.Finalise(webUserName, start, Nothing, Nothing, Nothing, False)

                End With

            Catch sqlEx As SqlException
                ' Errors land in the result rather than propagating; which argument carries the
                ' exception tells Finalise whether it was a SqlException or another kind.
                result.Finalise(webUserName, start, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(webUserName, start, Nothing, ex, Nothing, False)
            Finally
                result.Information = _infoMessage
                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Runs even when the procedure failed, so cached data is dropped after any
                ' attempt.
                CacheExpiry.ExpireProcessRelatedCache()

                If connection IsNot Nothing Then connection.CloseConn()
                connection.Dispose()
            End Try

            Return result
        Finally
            ' Errors raised before the inner Try, such as while creating the parameter, are not
            ' caught and propagate, but the hourglass is still hidden.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
