Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.EventLog

    ''' <summary>
    ''' Data access for the job event log: a save through usp_System_SaveEventLog.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "EventLog"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Saves one event log record. A Nothing EventLogID adds a new record; the procedure hands
        ''' the saved ID back in ReturnValue.
        ''' </summary>
        Public Function Save(EventLogID As Integer?, EventStatusID As Integer?, EventTypeID As Integer?, JobID As Integer?, ParameterText As String, RequestedByUID As Integer?, ScheduleDateTime As Date?, ScheduleID As Integer?, SchedulerID As Integer?, SchedulerName As String, ScheduleName As String) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim errorMessages As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                params.Add(ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.InputOutput, EventLogID))
                params.Add(ParameterHelper.CreateParameter("EventStatusID", SqlDbType.Int, ParameterDirection.Input, EventStatusID))
                params.Add(ParameterHelper.CreateParameter("EventTypeID", SqlDbType.Int, ParameterDirection.Input, EventTypeID))
                params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
                params.Add(ParameterHelper.CreateParameter("ParameterText", SqlDbType.VarChar, ParameterDirection.Input, ParameterText))
                params.Add(ParameterHelper.CreateParameter("RequestedByUID", SqlDbType.Int, ParameterDirection.Input, RequestedByUID))
                params.Add(ParameterHelper.CreateParameter("ScheduleDateTime", SqlDbType.DateTime, ParameterDirection.Input, ScheduleDateTime))
                params.Add(ParameterHelper.CreateParameter("ScheduleID", SqlDbType.Int, ParameterDirection.Input, ScheduleID))
                params.Add(ParameterHelper.CreateParameter("SchedulerID", SqlDbType.Int, ParameterDirection.Input, SchedulerID))
                params.Add(ParameterHelper.CreateParameter("SchedulerName", SqlDbType.VarChar, ParameterDirection.Input, SchedulerName))
                params.Add(ParameterHelper.CreateParameter("ScheduleName", SqlDbType.VarChar, ParameterDirection.Input, ScheduleName))
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_System_SaveEventLog",
                    .RootName = "EventLog",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                Dim start As Long = Date.Now.Ticks

                Try

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(3550),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    objCmd.ExecuteNonQuery()

                    ' The procedure hands the saved ID back through the same parameter
                    If objCmd.Parameters("@EventLogID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for EventLogID")
                    Else
                        procResult.ReturnValue = DirectCast(objCmd.Parameters("@EventLogID").Value, Integer?)
                    End If

                    procResult.Finalise(errorMessages, start)

                Catch ex As SqlException
                    procResult.Finalise(errorMessages, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(errorMessages, start, , ex)
                Finally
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
