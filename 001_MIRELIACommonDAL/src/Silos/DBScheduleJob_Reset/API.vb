Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBScheduleJob_Reset

    ''' <summary>
    ''' Resets a scheduled job through usp_System_ProcessDBScheduleJob_Reset.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Credentials are kept for the life of the object and read on every call to open a new
        ''' connection; nothing else is held between calls.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Execute never adds to this list. CacheExists reads it, and it matches items on
        ''' CacheItemID.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBScheduleJob_Reset"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item carries the ID, so a missing ID and a duplicated
                ' one both give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Drops the job's pending immediate request and its block, and cancels its runs left in progress. Failures are recorded on the returned ProcResult rather than thrown.
        ''' </summary>
        Public Function Execute(JobID As Integer?) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            ' The activity time is stamped before any work, so a call that later fails still
            ' counts as activity.
            APSV.LastActivityDateTime = Date.Now

            Try
                params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_System_ProcessDBScheduleJob_Reset",
                    .RootName = "DBScheduleJob_Reset",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                ' The start tick count given to Finalise is taken before the connection opens, not
                ' just before the procedure runs.
                Dim start As Long = Date.Now.Ticks

                Try

                    ' A failed open becomes an ordinary Exception carrying ConnectionError, so it
                    ' lands in the general catch and is recorded on procResult instead of
                    ' escaping.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(12241),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    objCmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    ' SqlExceptions are passed in a later argument position than other exceptions,
                    ' so Finalise receives the two kinds separately.
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Caches are cleared in Finally, so this happens on success, on a SQL failure
                    ' and on a failed connection alike.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                ' The outer Finally hides the hourglass on every path, including an exception
                ' raised while the parameter is built.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    ''' <summary>
    ''' Clears the scheduled job and event log caches once a job changes.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Clears the DBScheduleJob, EventLog and EventLog_List lists outright, whichever entries
        ''' the job touched, so their next reads go back to the database.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
            APSV.DataLayer.EventLog.CacheItemList.Clear()
            APSV.DataLayer.EventLog_List.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
