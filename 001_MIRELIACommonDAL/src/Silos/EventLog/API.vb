Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.EventLog

    ''' <summary>
    ''' Data access for the job event log: a cached read through usp_System_GetEventLog and a save
    ''' through usp_System_SaveEventLog.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Supplies server, database and login for both Get and Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Cleared in full by CacheExpiry.ExpireSaveRelatedCache after each Save, alongside the
        ''' EventLog_DeploymentList and EventLog_List lists.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "EventLog"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' False both when no entry has the ID and when two entries share it.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached item for the same parameters when there is one, otherwise queries the
        ''' database. A failed query returns an item with Success False, and that item is never
        ''' cached.
        ''' </summary>
        Public Function [Get](Optional EventLogID As Integer? = Nothing) As CacheItem

            ' Carries the requested EventLogID as its cache key; Nothing is a key of its own,
            ' separate from any number.
            Dim cacheitem = New CacheItem(EventLogID)
            cacheitem.ProcName = "usp_System_GetEventLog"
            cacheitem.RootName = "EventLog"
            cacheitem.RootDisplayName = "EventLog"

            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Get rid of the stale records from the blocking collection
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' The count is read once, so each item present at the start is taken once and
                    ' returned only if it has not expired; with 4 items, 2 of them expired, 2
                    ' remain.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Newest expiry first, so the longest-lived entry for this ID wins.
                For Each item In CacheItemList.OrderByDescending(Function(n) n.ExpiryDateTime)
                    ' Cache item matches if all parameters match
                    If GeneralHelpers.ExactMatch(item.EventLogID, EventLogID) Then
                        ' From here on the caller holds the cached object itself; its filled
                        ' MasterData skips the query block.
                        cacheitem = item
                        Exit For
                    End If
                Next

                ' Do we need to create this cache item?
                If cacheitem.MasterData Is Nothing Then

                    cacheitem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row limit all come from key 3552, which differs from the
                    ' key Save uses for its timeout.
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(3552)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(3552)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(3552)

                    Dim conn = New Connection
                    Dim objCmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable
                    Dim start As Long = Date.Now.Ticks
                    ' SQLParameters builds a fresh list each time it is read, so the parameters
                    ' stored here and those added to the command are separate objects.
                    cacheitem.Parameters = cacheitem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) = False Then
                            ' Raised so the open failure is finalised by the general catch like
                            ' any other error.
                            Throw New Exception(conn.ConnectionError)
                        End If

                        objCmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheitem.QueryTimeout,
                            .CommandText = cacheitem.ProcName
                        }
                        objCmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)
                        da.SelectCommand = objCmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Was the query truncated?
                        If dt.Rows.Count > cacheitem.MaxRows Then
                            cacheitem.IsMaxRows = True
                            ' Truncation keeps the first MaxRows rows, for example 10 of 12. A
                            ' limit of 0 or below returns an empty copy of the columns, avoiding
                            ' CopyToDataTable on an empty sequence.
                            dt = If(cacheitem.MaxRows <= 0, dt.Clone(), (From n In dt
                                  Take cacheitem.MaxRows).CopyToDataTable)
                        End If

                        ' Add the cache item successfully
                        cacheitem.MasterData = dt
                        ' Only a fully loaded item reaches the cache; an exception before this
                        ' line leaves the list unchanged.
                        CacheItemList.Add(cacheitem)
                        cacheitem.Finalise(webUserName, start)

                    Catch ex As SqlException
                        cacheitem.Finalise(webUserName, start, , , ex)
                    Catch ex As Exception
                        cacheitem.Finalise(webUserName, start, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    If cacheitem.Success = False Then Return cacheitem

                End If

                ' Handler runs on every return of a truncated item, whether fresh or cached.
                If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitem)

                Return cacheitem

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Saves one event log record. A Nothing EventLogID adds a new record; the procedure hands
        ''' the saved ID back in ReturnValue.
        ''' </summary>
        Public Function Save(EventLogID As Integer?, EventStatusID As Integer?, EventTypeID As Integer?, JobID As Integer?, ParameterText As String, RequestedByUID As Integer?, ScheduleDateTime As Date?, ScheduleID As Integer?, SchedulerID As Integer?, SchedulerName As String, ScheduleName As String) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                ' InputOutput lets the procedure write the saved ID back into this same parameter.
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
                ' Built before connecting so every failure path below can record onto it.
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_System_SaveEventLog",
                    .RootName = "EventLog",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' Shown inside the outer Try, so its Finally hides it on every exit.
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
                        ' The procedure has already run by this point, so a failure reported here
                        ' does not mean nothing was written.
                        Throw New Exception("No value was returned for EventLogID")
                    Else
                        ' The value comes back boxed as Integer, which DirectCast unboxes into
                        ' Integer?.
                        procResult.ReturnValue = DirectCast(objCmd.Parameters("@EventLogID").Value, Integer?)
                    End If

                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Runs on success and failure alike, so every save attempt empties the three
                    ' event log caches before the connection closes.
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
