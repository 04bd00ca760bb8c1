' Runs the overnight login-session procedure, which takes no parameters, and returns its outcome
' as a ProcResult. Execute follows the same sequence as the login call: open, run, finalise, then
' clean up. It differs in gathering server info messages through a lambda bound to a local
' builder, so each call keeps its own messages. Afterwards it clears only the session caches
' listed in this silo's CacheExpiry.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.LoginSession_Overnight
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "LoginSession_Overnight"
        ''' <summary>
        ''' Matches only when exactly one item carries the ID; none or duplicates give False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute() As ProcResult

            ' Left empty, since the procedure takes no arguments, but the list is still passed to
            ' ProcResult and to AddRange.
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try

                Dim proc As New ProcResult With {.ProcName = "usp_System_ProcessLoginSession_Overnight", .RootName = "LoginSession_Overnight", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks
                Dim infoMessage As New Text.StringBuilder
                ' The lambda is kept in a variable so the same delegate instance can be passed to
                ' RemoveHandler later; writing a fresh lambda there would not detach this one.
                Dim infoHandler As SqlInfoMessageEventHandler = Sub(sender As Object, e As SqlInfoMessageEventArgs) infoMessage.AppendLine(e.Message)
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(20117)
                    cmd.CommandText = proc.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    AddHandler cmd.Connection.InfoMessage, infoHandler

                    cmd.ExecuteNonQuery()

                    proc.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    proc.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch e As Exception
                    ' Errors are handed to Finalise, not rethrown, so the caller receives a result
                    ' instead of an exception.
                    proc.Finalise(webUserName, startTicks, Nothing, e, Nothing, False)
                Finally
                    proc.Information = infoMessage
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, infoHandler
                    ' Runs on success and on failure alike, before the connection is closed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return proc

            Finally
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class
End Namespace
