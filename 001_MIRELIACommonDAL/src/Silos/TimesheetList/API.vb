Option Strict Off
Option Explicit On
Option Infer Off

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.TimesheetList
''' <summary>
''' Runs usp_GetTimesheetList and keeps each result set in CacheItemList until it expires, so
''' repeated requests can be answered without going back to the database.
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TimesheetList"
    ''' <summary>
    ''' True only when exactly one cached entry has this id. If none or two entries share the id,
    ''' the result is False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item As CacheItem) (item.CacheItemID = id)).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' A parameter left as Nothing means no restriction. On failure the entry is returned with
    ''' Success False and no client, engineer, job or machine filtering applied.
    ''' </summary>
    Public Function [Get](Optional FromDate As Date? = Nothing,
                           Optional ToDate As Date? = Nothing,
                           Optional ClientID As Integer? = Nothing,
                           Optional EngineerUID As Integer? = Nothing,
                           Optional JobNumber As Integer? = Nothing,
                           Optional MachineID As Integer? = Nothing) As CacheItem

        ' This fresh entry stands in for a cache miss. It is swapped for a cached entry on a hit,
        ' and a Nothing MasterData is what marks the miss.
        Dim myCacheEntry As New CacheItem(FromDate, ToDate, ClientID, EngineerUID, JobNumber, MachineID)
        Dim olditem As CacheItem
        Dim webUserName As String = Nothing

        myCacheEntry.ProcName = "usp_GetTimesheetList"

        myCacheEntry.RootName = "TimesheetList"
        myCacheEntry.RootDisplayName = "TimesheetList"

        ' Stamped on every call, whether it is answered from the cache or from the database.
        APSV.LastActivityDateTime = Date.Now
        Try

            '=====================================================================
            'Free memory - Remove anything that has expired from the cache
            'Do this irrespective of whether the you have a cache hit or have to go back to the DB
            '=====================================================================
            For i As Integer = 1 To Me.CacheItemList.Count
                If CacheItemList.TryTake(olditem) AndAlso olditem.ExpiryDateTime > Date.Now Then CacheItemList.Add(olditem)
            Next


            '=====================================================================
            'Find out if we already have this item ready to go >
            'and is IsMaxRows > Http Status 413
            'and is Not Expired
            'So that we don't need to go back to the DB.
            'If the cache already exists...make sure it is not only found,
            'but has not expired.  If it HAS expired, then get a new version from the DB
            '=====================================================================
            For Each olditem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' Entries are visited newest expiry first, so when several match, the one that
                ' lives longest is reused.
                If olditem.IsMaxRows Then
                    '=====================================================================
                    'If MaxRows then we need a precise match because we don't want to create
                    'a "truncated" result set and then return it for a less restrictive (more records)
                    'request
                    '=====================================================================
                    If GeneralHelpers.ExactMatch(olditem.FromDate, FromDate) AndAlso
                       GeneralHelpers.ExactMatch(olditem.ToDate, ToDate) AndAlso
                       GeneralHelpers.ExactMatch(olditem.ClientID, ClientID) AndAlso
                       GeneralHelpers.ExactMatch(olditem.EngineerUID, EngineerUID) AndAlso
                       GeneralHelpers.ExactMatch(olditem.JobNumber, JobNumber) AndAlso
                       GeneralHelpers.ExactMatch(olditem.MachineID, MachineID) Then
                        myCacheEntry = olditem
                        Exit For
                    End If
                Else
                    '=====================================================================
                    'If we have NOT hit the MaxRows problem then we can look for a cache
                    'result to return even if the original request had an even more restrictive
                    'criteria
                    '=====================================================================
                    If GeneralHelpers.ExactMatch(olditem.FromDate, FromDate) AndAlso
                       GeneralHelpers.ExactMatch(olditem.ToDate, ToDate) AndAlso
                       (Not olditem.ClientID.HasValue OrElse GeneralHelpers.ExactMatch(olditem.ClientID, ClientID)) AndAlso
                       (Not olditem.EngineerUID.HasValue OrElse GeneralHelpers.ExactMatch(olditem.EngineerUID, EngineerUID)) AndAlso
                       (Not olditem.JobNumber.HasValue OrElse GeneralHelpers.ExactMatch(olditem.JobNumber, JobNumber)) AndAlso
                       (Not olditem.MachineID.HasValue OrElse GeneralHelpers.ExactMatch(olditem.MachineID, MachineID)) Then

                        ' Example: a cached entry with no ClientID filter can serve a request for
                        ' ClientID 5, because ApplyLinq narrows its rows in memory. The date range
                        ' must still match exactly, because dates are only applied by the
                        ' procedure.
                        myCacheEntry = olditem
                        Exit For
                    End If
                End If
            Next

            ' MasterData is still Nothing only when no cached entry matched.
            If myCacheEntry.MasterData Is Nothing Then

                ' The id comes from the current tick count, so two misses in the same tick get the
                ' same id.
                myCacheEntry.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row cap are all read from the data layer under the same key.
                myCacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2329)
                myCacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2329)
                myCacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(2329)

                Dim conn As New Framework.Connection
                Dim sqlCmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Int64

                startTicks = Date.Now.Ticks

                ' Records the parameters sent on the entry, so the caller can see what was
                ' queried.
                myCacheEntry.Parameters = myCacheEntry.SQLParameters
                Try
                    ' The outer Finally hides the hourglass on every exit, including the early
                    ' return on failure and cache hits.
                    APSV.ShowDALHourGlass?.Invoke()
                    '=====================================================================
                    'Open the connection and populate the dattable.
                    'Catch any DB related errors having failed to create and open a connection
                    '=====================================================================
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    sqlCmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = myCacheEntry.QueryTimeout,
                    .CommandText = myCacheEntry.ProcName
                    }
                    sqlCmd.Parameters.AddRange(myCacheEntry.SQLParameters.ToArray)

                    da.SelectCommand = sqlCmd

                    ' BeginLoadData suspends notifications and constraint checks during Fill.
                    ' EndLoadData turns them back on and can throw, and the general Catch handles
                    ' that.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    '=====================================================================
                    'Masterdata cannot be larger than MaxRows
                    '=====================================================================
                    If dt.Rows.Count > myCacheEntry.MaxRows Then
                        myCacheEntry.IsMaxRows = True
                        dt = If(myCacheEntry.MaxRows <= 0, dt.Clone(), (From row As DataRow In dt
                                              Take myCacheEntry.MaxRows).CopyToDataTable)
                    End If
                    myCacheEntry.MasterData = dt

                    ' Only a fully loaded result reaches the cache. Any failure before this line
                    ' leaves nothing cached, so the next call tries the database again.
                    CacheItemList.Add(myCacheEntry)

                    myCacheEntry.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' A SqlException goes to Finalise in its own argument, kept apart from other
                    ' exceptions.
                    myCacheEntry.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    myCacheEntry.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                    'Close the connection whether the open was successful or not
                    'otherwise subsequent connection attempts may fail depending on
                    'pooling settings.
                Finally
                    conn?.CloseConn()
                    conn?.Dispose()
                    da?.Dispose()
                End Try
                ' A failed load is returned as is, without ApplyLinq.
                If Not myCacheEntry.Success Then
                    Return myCacheEntry
                End If
            End If

            ' Raised for every truncated result, whether it came from the cache or was loaded just
            ' now.
            If myCacheEntry.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(myCacheEntry)
            End If

            ' The procedure has already applied the dates. The four IDs are filtered in memory
            ' here, which is what allows a broader cached entry to serve a narrower request.
            Return myCacheEntry.ApplyLinq(ClientID, EngineerUID, JobNumber, MachineID)
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
