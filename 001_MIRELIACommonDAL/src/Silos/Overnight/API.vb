' Runs the overnight processing stored procedure and reports the outcome as a ProcResult instead
' of throwing. Execute opens a connection with the credentials given to the constructor, attaches
' Proc_InfoMessage so that server messages are gathered in _infoMessage, runs the procedure with
' no parameters, and records success or the SQL or general exception through Finalise. Whatever
' the outcome, it then attaches the collected messages, detaches the handler, clears the
' process-related caches through CacheExpiry and closes the connection, while the outer Finally
' hides the hourglass shown at the start.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports System.Text
Imports MIRELIA.Common.DAL.Helpers
Imports System.Collections.Concurrent

Namespace Silos.Overnight
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Private _infoMessage As StringBuilder

    ''' <summary>
    ''' The cached data collection
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    ''' <summary>
    ''' The cache section name
    ''' </summary>
    Friend Property CacheName As String = "Overnight"

    ''' <summary>
    ''' Default property, so an instance can be indexed by ID; it is True only when exactly one
    ''' cached item has that ID, so both a missing ID and a duplicated one give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
                        Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' --------------------------------------------------------------------------------
    ''' <Description>
    ''' Runs the usp_System_ProcessOvernight stored proc 
    ''' </Description>
    ''' --------------------------------------------------------------------------------
    Public Function Execute() As ProcResult

        Dim params As New List(Of SqlParameter)
        ' Stays Nothing and is passed to every Finalise call.
        Dim webUserName As String = Nothing

        'record current time as last activity
        MIRELIA.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        Try

            'Store proc audit begin
            Dim proc As New ProcResult With {
                .ProcName = "usp_System_ProcessOvernight",
                .RootName = "Overnight",
                .Parameters = params,
                .ProcType = Constants.Enums.ProcType.PROCESS
            }

            'Show DAL hourglass
            MIRELIA.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

            'open connection to server
            Using dbConn As New Connection
                Dim dbComm As New SqlCommand
                'store proc initial time
                Dim callTime As Long = DateTime.Now.Ticks
                Try

                    ' A new builder for each call, so Information holds only the messages from
                    ' this run.
                    _infoMessage = New StringBuilder

                    'open
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' Turned into an exception so that the general catch below records the
                        ' connection error in the result.
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    'define command
                    dbComm.Connection = dbConn.Conn
                    dbComm.CommandType = CommandType.StoredProcedure
                    dbComm.CommandTimeout = MIRELIA.Common.Helpers.APSV.DataLayer.GetQueryTimeout(20221) 'record 20221
                    dbComm.CommandText = proc.ProcName
                    dbComm.Parameters.AddRange(params.ToArray)

                    'run command
                    AddHandler dbComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs after the handler is attached, so messages raised while the procedure
                    ' executes reach _infoMessage.
                    dbComm.ExecuteNonQuery()

                    'Store proc audit, IF NO ERROR OCCURS
                    proc.Finalise(webUserName, callTime, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    'store proc audit, IF SQL ERROR OCCURS
                    proc.Finalise(webUserName, callTime, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception
                    'store proc audit, IF EXCEPTION OCCURS
                    proc.Finalise(webUserName, callTime, Nothing, ex, Nothing, False)

                Finally
                    ' Runs on success and on failure alike, so the result always carries the
                    ' messages and the caches are expired even when the procedure failed.
                    proc.Information = _infoMessage
                    ' Connection is still unset if opening failed, because the throw happens
                    ' before it is assigned.
                    If dbComm.Connection IsNot Nothing Then
                        RemoveHandler dbComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    'expire cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    dbConn.CloseConn()

                End Try
            End Using

            ' Reached whether or not the procedure failed, because the inner catches record errors
            ' instead of rethrowing them.
            Return proc

        Finally
            'Hide DAL hourglass
            MIRELIA.Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Appends each message as a line and relies on Execute having created _infoMessage before the
    ''' handler is attached.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
