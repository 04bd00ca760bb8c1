' Runs the stored procedure usp_Permissions_ProcessDBUser_VerifyRequest for an optional user ID
' and returns a Framework.ProcResult describing the outcome. Execute opens its own connection with
' the credentials given to the constructor and attaches Proc_InfoMessage so that PRINT output is
' gathered into a StringBuilder. That text is then copied into the result. Errors raised while
' opening or executing are passed to ProcResult.Finalise rather than thrown. The inner Finally
' detaches the handler, expires process-related caches and closes the connection, and the outer
' Finally hides the hourglass.
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUser_VerifyRequest

    Public Class API

#Region "Private Fields and Methods"

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Recreated at the start of each Execute call and appended to by Proc_InfoMessage while
        ''' the command runs.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

#End Region

#Region "Constructors"

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Public Properties"

        Friend Property CacheItemList As Concurrent.BlockingCollection(Of Framework.CacheItem) = New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "DBUser_VerifyRequest"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID; no match and duplicate
                ' matches both give False.
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' DBUserID is optional and is handed to CreateParameter as is, so an omitted ID arrives
        ''' there as Nothing.
        ''' </summary>
        Public Function Execute(
            Optional DBUserID As Integer? = Nothing) _
            As Framework.ProcResult

            Dim params As New List(Of SqlClient.SqlParameter)
            Dim startedOn As Long?
            Dim webUserName As String = Nothing

            ' Stamped before any work starts, so a call that later fails still counts as activity.
            APSV.LastActivityDateTime = Date.Now

            Try
                params.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

                Dim procResult As New Framework.ProcResult With {
                    .ProcName = "usp_Permissions_ProcessDBUser_VerifyRequest",
                    .RootName = "DBUser_VerifyRequest",
                    .Parameters = params,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }

                ' Null-conditional call: if no hourglass callback is set, nothing happens; the
                ' matching hide is in the outer Finally.
                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Framework.Connection
                Dim cmd As New SqlClient.SqlCommand

                startedOn = Date.Now.Ticks
                ' Retrieve PRINT statements from the Stored Procedure.
                _infoMessage = New Text.StringBuilder()

                Try

                    ' A failed open becomes a plain exception carrying the connection error text,
                    ' so it is reported through the general Exception branch below.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(21151)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(params.ToArray)

                    ' Attached before ExecuteNonQuery so PRINT messages raised during the run
                    ' reach _infoMessage.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, startedOn, Nothing, Nothing, Nothing, False)

                Catch errSqlExcept As SqlClient.SqlException

                    ' SQL errors go in a different Finalise argument from other exceptions,
                    ' keeping the two kinds apart in the result.
                    procResult.Finalise(webUserName, startedOn, Nothing, Nothing, errSqlExcept, False)
                Catch ex As Exception

                    procResult.Finalise(webUserName, startedOn, Nothing, ex, Nothing, False)

                Finally

                    ' Set in Finally so the result carries any PRINT output gathered before a
                    ' failure.
                    procResult.Information = _infoMessage

                    ' Remove the event handler.
                    If cmd.Connection IsNot Nothing Then
                        ' cmd.Connection is assigned only after a successful open, so this check
                        ' skips removal when opening failed.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs on success and failure alike, so related caches are dropped even if the
                    ' procedure errored part-way.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()

                End Try

                Return procResult

            Finally

                ' Hides the hourglass even when building the parameter or result throws before the
                ' inner Try is reached.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

#Region "Events"

        ''' <summary>
        ''' Each server info message is appended on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

End Namespace
