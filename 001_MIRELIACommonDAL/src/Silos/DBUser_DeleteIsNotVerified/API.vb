' Runs one parameterless stored procedure that processes users awaiting verification, and reports
' the outcome as a ProcResult. Execute opens a connection from the credentials given to the
' constructor and attaches Proc_InfoMessage so server messages collect in a StringBuilder. It runs
' the procedure and finalises the result with timing and any exception. It then expires related
' caches and closes the connection. An outer Finally hides the hourglass whether setup or
' execution fails.
Imports System.Data
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Constants.Enums
Imports System.Text
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Linq

Namespace Silos.DBUser_DeleteIsNotVerified
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Recreated at the start of each Execute run and filled by Proc_InfoMessage while the
        ''' procedure runs. The Finally block hands it to the ProcResult.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_DeleteIsNotVerified"
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one cached item has this ID, so no match and duplicate
                ' matches both give False. It scans the whole collection on each lookup.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute() As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            ' Stamped before any work, so the activity time updates even when the call later
            ' fails.
            APSV.LastActivityDateTime = DateTime.Now
            Try
                ' Setup ProcResult
                Dim procResult As New ProcResult With
                {
                    .ProcName = "usp_Permissions_ProcessDBUser_DeleteIsNotVerified",
                    .RootName = "DBUser_DeleteIsNotVerified",
                    .Parameters = parameters,
                    .ProcType = ProcType.PROCESS
                }
                ' Show hourglass
                APSV.ShowDALHourGlass?.Invoke()
                ' Setup Connection & Command objects
                Dim dbConn As New Connection
                Dim cmd As New SqlCommand
                ' Start ticks are passed to Finalise on every path, so duration is recorded for
                ' failures too.
                Dim startTimeInTicks As Long = DateTime.Now.Ticks
                _infoMessage = New StringBuilder

                Try
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConn.ConnectionError)
                    End If

                    cmd.Connection = dbConn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(21142)
                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray())

                    ' Must be attached before ExecuteNonQuery, because informational messages such
                    ' as PRINT output are raised while the command runs.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()
                    ' All three Finalise calls differ only in which exception slot is filled:
                    ' none, the general exception, or the SqlException.
                    procResult.Finalise(webUserName, startTimeInTicks, Nothing, Nothing, Nothing, False)

                Catch exSql As SqlException
                    procResult.Finalise(webUserName, startTimeInTicks, Nothing, Nothing, exSql, False)
                Catch ex As Exception
                    procResult.Finalise(webUserName, startTimeInTicks, Nothing, ex, Nothing, False)
                Finally
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs on success and failure alike, so cached reads are dropped even if the
                    ' procedure failed partway.
                    CacheExpiry.ExpireProcessRelatedCache()
                    dbConn?.CloseConn()
                    dbConn.Dispose()
                End Try
                Return procResult
            Finally
                ' This outer Finally hides the hourglass even when building the ProcResult or the
                ' connection throws.
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(ByVal sender As [Object], ByVal e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
