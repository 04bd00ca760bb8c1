Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.EventLog_Notes

    ''' <summary>
    ''' Saves the notes (the job log) of an event log record through usp_System_SaveEventLog_Notes.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Read each time Save opens its connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "EventLog_Notes"

        ''' <summary>
        ''' True only when exactly one cached item has this id. Save itself never adds items here.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Runs usp_System_SaveEventLog_Notes. Failures are recorded on the returned ProcResult
        ''' rather than thrown.
        ''' </summary>
        Public Function Save(EventLogID As Integer?, Notes As String) As ProcResult

            ' Built inside the Try and shared by the ProcResult, for reporting, and by the
            ' command.
            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            ' Stamped before any database work, so a failed save still counts as activity.
            APSV.LastActivityDateTime = Date.Now

            Try
                params.Add(ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.Input, EventLogID))
                ' Notes goes as VarChar. No length is set here, so any limit comes from
                ' ParameterHelper or the procedure.
                params.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_System_SaveEventLog_Notes",
                    .RootName = "EventLog_Notes",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' Shown before the connection opens. The outer Finally hides it, so even an
                ' exception thrown by Finalise leaves it hidden.
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                Dim start As Long = Date.Now.Ticks

                Try

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        ' A failed open becomes an ordinary exception, so it is recorded by the
                        ' general Catch rather than thrown to the caller.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(15507),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    ' No result set or return value is read; success means only that no exception
                    ' was raised.
                    objCmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Runs on success and on failure alike, clearing the EventLog,
                    ' EventLog_DeploymentList and EventLog_List caches before the connection
                    ' closes. A save that failed part-way still leaves no stale list behind.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
