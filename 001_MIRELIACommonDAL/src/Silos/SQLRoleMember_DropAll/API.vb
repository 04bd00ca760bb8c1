Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.SQLRoleMember_DropAll

    ''' <summary>
    ''' Drops every database user from the SQL roles.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Credentials for the connection that each Execute call opens and closes itself.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Reset at the start of every Execute; Proc_InfoMessage appends each printed message as a
        ''' new line.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Not touched by Execute; CacheExists is its only reader here.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SQLRoleMember_DropAll"

        ''' <summary>
        ''' Exactly one item with the ID gives True. None, or a duplicate pair such as two items
        ''' with ID 9 (Count 2), gives False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Runs usp_Permissions_ProcessSQLRoleMember_DropAll. Failures are recorded on the returned
        ''' ProcResult rather than thrown.
        ''' </summary>
        Public Function Execute() As ProcResult

            ' No parameters are passed to the procedure; the empty list is kept on the result for
            ' reporting.
            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            ' Wraps the whole call so the hourglass is hidden whether Execute returns normally or
            ' throws.
            Try

                Dim procResult As New ProcResult With {
                    .ProcName = "usp_Permissions_ProcessSQLRoleMember_DropAll",
                    .RootName = "SQLRoleMember_DropAll",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                ' Read before opening the connection, so the time handed to Finalise covers the
                ' open as well.
                Dim start As Long = Date.Now.Ticks

                ' Collect the messages the procedure prints
                _infoMessage = New StringBuilder
                Try

                    ' A False return is raised as an Exception carrying ConnectionError, so it
                    ' ends up recorded on the result rather than thrown to the caller.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2270),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    ' Subscribed before ExecuteNonQuery; messages the procedure prints are raised
                    ' as InfoMessage events during execution.
                    AddHandler objCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    objCmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    ' Because SqlException derives from Exception, it must be caught first. It is
                    ' passed in the fifth argument, while other exceptions go in the fourth.
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Done in Finally, so the result carries the printed messages even when the
                    ' call failed.
                    procResult.Information = _infoMessage
                    If objCmd?.Connection IsNot Nothing Then RemoveHandler objCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs on every outcome, clearing the permission caches after both success and
                    ' failure.
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
