' Reads job checklist rows through a per-instance cache and writes single checklist entries
' through stored procedures. Get first drops expired cache entries, then reuses the
' latest-expiring entry whose JobID matches. Only on a miss does it query, cap the rows at MaxRows
' and add the new entry to CacheItemList. Save and Delete each open their own connection and run
' one procedure. They record the outcome through Finalise, then empty this and related silo caches
' through CacheExpiry so later reads reload. Get, Save and Delete each stamp
' APSV.LastActivityDateTime and hide the hourglass on exit.
Imports MIRELIA.Common.DAL.Framework
Imports System.Linq
Imports System.Collections.Concurrent
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers.Extensions

Namespace Silos.JobCheckList
Public Class API

    ''' <summary>
    ''' Server, database and login used to open a new connection on every Get, Save and Delete call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Entries held by this instance. Get removes expired ones, and CacheExpiry empties the list
    ''' after a job checklist save or delete.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "JobCheckList"

    ''' <summary>
    ''' True only when exactly one cached entry carries the given ID; zero matches and duplicate
    ''' matches both give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From c In CacheItemList
                    Where c.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a cached or freshly loaded item for JobID. On a failed load the item comes back with
    ''' Success false and is not added to the cache.
    ''' </summary>
    Public Function [Get](Optional ByVal JobID As Integer? = Nothing) As CacheItem
        ' Starts as an empty candidate. If no cached entry replaces it, its Nothing MasterData
        ' marks a miss below.
        Dim result As New CacheItem(JobID)
        result.ProcName = "usp_GetJobCheckList"
        result.RootName = "JobCheckList"
        result.RootDisplayName = "JobCheckList"

        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            'clear out any cache entries that have expired
            For i As Integer = 1 To CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                ' Count is read once, so each entry present at the start is taken once: unexpired
                ' ones go back on the end and expired ones are dropped. With three entries, one of
                ' them expired, the loop leaves two.
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
            Next

            'return the first matching cache entry
            For Each CachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Capped and uncapped entries are chosen by the same exact JobID test, and the
                ' descending order makes the latest-expiring match win.
                If CachedItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(CachedItem.JobID, JobID) Then
                        result = CachedItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(CachedItem.JobID, JobID) Then
                        result = CachedItem
                        Exit For
                    End If
                End If
            Next

            ' A miss, since entries added by this method always carry the MasterData set below.
            If result.MasterData Is Nothing Then

                ' The tick count becomes the ID that CacheExists looks up.
                result.CacheItemID = DateTime.Now.Ticks
                ' Timeout, lifetime and row cap come from the data layer's settings for this
                ' query.
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15882)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15882)
                result.MaxRows = APSV.DataLayer.GetMaxRows(15882)

                Dim PopulateCacheItemTimer As Long
                Dim _conn As New Connection
                Dim sqlCmd As SqlClient.SqlCommand
                Dim sqlDA As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable

                ' Start ticks, passed to Finalise together with the outcome.
                PopulateCacheItemTimer = DateTime.Now.Ticks

                ' Stores one parameter list on the item, while the command gets a second list
                ' built separately. SQLParameters creates new objects on each read, and a
                ' SqlParameter can belong to only one command's collection.
                result.Parameters = result.SQLParameters

                Try

                    ' Shown only on a cache miss, while the outer Finally hides it on every path.
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is thrown so that the general Catch records the connection
                    ' error on the result.
                    If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(_conn.ConnectionError)
                    End If

                    sqlCmd = New SqlClient.SqlCommand With
                                        {
                                            .Connection = _conn.Conn,
                                            .CommandType = CommandType.StoredProcedure,
                                            .CommandTimeout = result.QueryTimeout,
                                            .CommandText = result.ProcName
                                        }


                    sqlCmd.Parameters.AddRange(result.SQLParameters.ToArray)

                    sqlDA.SelectCommand = sqlCmd

                    ' Load mode suspends notifications, index upkeep and constraint checks while
                    ' Fill adds the rows.
                    dt.BeginLoadData()
                    sqlDA.Fill(dt)
                    dt.EndLoadData()

                    ' For example, with MaxRows 500 and 620 rows returned, the first 500 are kept
                    ' and IsMaxRows is set. If MaxRows is 0, an empty table with the same columns
                    ' is kept.
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = If(result.MaxRows <= 0, dt.Clone(), dt.AsEnumerable().Take(result.MaxRows).CopyToDataTable())
                    End If

                    result.MasterData = dt

                    ' Added before Finalise, so a hit on a later call returns this same object.
                    CacheItemList.Add(result)
                    result.Finalise(webUserName, PopulateCacheItemTimer, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException
                    result.Finalise(webUserName, PopulateCacheItemTimer, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    result.Finalise(webUserName, PopulateCacheItemTimer, Nothing, ex, Nothing, False)
                Finally
                    ' The connection is closed and disposed on every outcome, including a failed
                    ' open.
                    If _conn IsNot Nothing Then _conn.CloseConn()
                    _conn.Dispose()
                    sqlDA.Dispose()
                End Try

                ' A failed load returns here, so HandleDALIsMaxRows is not raised for it.
                If Not result.Success Then Return result

            End If

            ' Raised for cache hits as well as fresh loads whenever the stored data was capped.
            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Sets one checklist entry's checked flag and returns the ID the procedure reports, in
    ''' ReturnValue.
    ''' </summary>
    Public Function Save(ByVal JobChecklistID As Integer?, ByVal IsChecked As Boolean) As ProcResult


        Dim result As ProcResult
        Dim params As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try


            ' InputOutput lets the procedure write the entry ID back into this same parameter,
            ' which is read after execution.
            params.Add(Helpers.ParameterHelper.CreateParameter("JobChecklistID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, JobChecklistID))
            params.Add(Helpers.ParameterHelper.CreateParameter("IsChecked", Data.SqlDbType.Bit, Data.ParameterDirection.Input, IsChecked))

            result = New ProcResult With
                        {
                            .ProcName = "usp_SaveJobCheckList",
                            .RootName = "JobCheckList",
                            .Parameters = params,
                            .ProcType = Constants.Enums.ProcType.SAVE
                        }

            APSV.ShowDALHourGlass?.Invoke()

            Dim _conn As New Connection
            Dim sqlCmd As SqlClient.SqlCommand
            Dim SaveRecordTimer As Long = DateTime.Now.Ticks

            Try

                If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(_conn.ConnectionError)
                End If

                sqlCmd = New SqlClient.SqlCommand() With
                                    {
                                        .Connection = _conn.Conn,
                                        .CommandType = Data.CommandType.StoredProcedure,
                                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2209),
                                        .CommandText = result.ProcName
                                    }

                sqlCmd.Parameters.AddRange(params.ToArray)

                sqlCmd.ExecuteNonQuery()

                ' A DBNull ID is turned into an error, so the result is finalised as a failure
                ' even though the procedure ran.
                If sqlCmd.Parameters("@JobChecklistID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for JobChecklistID")
                Else
                    result.ReturnValue = DirectCast(sqlCmd.Parameters("@JobChecklistID").Value, Integer?)
                End If

                result.Finalise(webUserName, SaveRecordTimer, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlClient.SqlException
                result.Finalise(webUserName, SaveRecordTimer, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(webUserName, SaveRecordTimer, Nothing, ex, Nothing, False)
            Finally
                ' Related caches are emptied even when the save failed, so the next reads go back
                ' to the database.
                CacheExpiry.ExpireSaveRelatedCache()
                If _conn IsNot Nothing Then _conn.CloseConn()
                _conn.Dispose()
            End Try

            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Deletes one checklist entry with the same flow as Save, but has no output parameter to read.
    ''' </summary>
    Public Function Delete(ByVal JobChecklistID As Integer?) As ProcResult

        Dim result As ProcResult
        Dim params As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try


            params.Add(Helpers.ParameterHelper.CreateParameter("JobChecklistID", Data.SqlDbType.Int, Data.ParameterDirection.Input, JobChecklistID))

            result = New ProcResult With
                        {
                            .ProcName = "usp_DeleteJobCheckList",
                            .RootName = "JobCheckList",
                            .Parameters = params,
                            .ProcType = Constants.Enums.ProcType.DELETE
                        }

            APSV.ShowDALHourGlass?.Invoke()

            Dim _conn As New Connection
            Dim sqlCmd As SqlClient.SqlCommand
            Dim SaveRecordTimer As Long = DateTime.Now.Ticks

            Try

                If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(_conn.ConnectionError)
                End If

                sqlCmd = New SqlClient.SqlCommand() With
                                    {
                                        .Connection = _conn.Conn,
                                        .CommandType = Data.CommandType.StoredProcedure,
                                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2207),
                                        .CommandText = result.ProcName
                                    }

                sqlCmd.Parameters.AddRange(params.ToArray)

                sqlCmd.ExecuteNonQuery()

                result.Finalise(webUserName, SaveRecordTimer, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlClient.SqlException
                result.Finalise(webUserName, SaveRecordTimer, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(webUserName, SaveRecordTimer, Nothing, ex, Nothing, False)
            Finally
                ' As with Save, related caches are cleared on every outcome.
                CacheExpiry.ExpireDeleteRelatedCache()
                If _conn IsNot Nothing Then _conn.CloseConn()
                _conn.Dispose()
            End Try

            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
