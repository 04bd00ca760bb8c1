' Serves the system date from the database through a small in-memory cache. Get first drops
' expired entries from this instance's BlockingCollection, then reuses the entry with the latest
' expiry. Only when none remains does it run the usp_System_GetSysDate stored procedure, cap the
' rows at MaxRows, store the table as MasterData and add the entry to the cache. APSV hooks
' bracket the work: the hourglass is shown before the query and hidden on every exit, and a
' truncated result is passed to HandleDALIsMaxRows.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.SysDate
Public Class API

    ''' <summary>
    ''' Server, database, user and password used for each connection that Get opens.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Shared by every Get call on this instance; entries are added only after a complete fill, so
    ''' each cached entry carries MasterData.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SysDate"
    ''' <summary>
    ''' True only when exactly one cached entry has the given CacheItemID; zero matches and
    ''' duplicate matches both give False.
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
    ''' On a cache hit the caller receives the same object that stays in the cache, not a copy.
    ''' </summary>
    Public Function [Get]() As CacheItem

        Dim myCacheEntry As New CacheItem
        Dim olditem As CacheItem

        myCacheEntry.ProcName = "usp_System_GetSysDate"

        myCacheEntry.RootName = "SysDate"
        myCacheEntry.RootDisplayName = "SysDate"

        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = Date.Now
        Try

            '=====================================================================
            'Free memory - Remove anything that has expired from the cache
            '=====================================================================
            For i As Integer = 1 To CacheItemList.Count
                ' Rotates through the collection once, taking each entry and re-adding it only if
                ' it is unexpired. For three entries with one expired, there are three takes and
                ' two adds, which leave two entries.
                If CacheItemList.TryTake(olditem) AndAlso olditem.ExpiryDateTime > Date.Now Then CacheItemList.Add(olditem)
            Next

            '=====================================================================
            'Take the latest cached item, if there is one
            '=====================================================================
            For Each olditem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' SysDate takes no parameters, so any surviving entry answers the request, and
                ' ordering by expiry picks the newest.
                myCacheEntry = olditem
                Exit For
            Next

            ' This is Nothing only for the fresh entry built above, because cached entries always
            ' had MasterData set before being added.
            If myCacheEntry.MasterData Is Nothing Then

                myCacheEntry.CacheItemID = Date.Now.Ticks
                ' All three settings are read with the same key.
                myCacheEntry.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2253)
                myCacheEntry.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2253)
                myCacheEntry.MaxRows = APSV.DataLayer.GetMaxRows(2253)

                Dim conn As New Framework.Connection
                Dim sqlCmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim startTicks As Int64

                startTicks = Date.Now.Ticks

                myCacheEntry.Parameters = myCacheEntry.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    '=====================================================================
                    'Open the connection and populate the datatable.
                    '=====================================================================
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes a general Exception, so it reaches the second
                        ' Catch and goes to Finalise in the general-error argument rather than the
                        ' SqlException one.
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

                    ' BeginLoadData suspends notifications, index maintenance and constraints
                    ' while Fill loads the rows, and EndLoadData restores them.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    '=====================================================================
                    'Masterdata cannot be larger than MaxRows
                    '=====================================================================
                    If dt.Rows.Count > myCacheEntry.MaxRows Then
                        myCacheEntry.IsMaxRows = True
                        ' CopyToDataTable throws on an empty sequence, so a MaxRows of zero or
                        ' less yields an empty clone with the same columns. With MaxRows 500 and
                        ' 730 rows, the first 500 are kept and IsMaxRows is set.
                        dt = If(myCacheEntry.MaxRows <= 0, dt.Clone(), (From row As DataRow In dt
                                              Take myCacheEntry.MaxRows).CopyToDataTable)
                    End If
                    myCacheEntry.MasterData = dt

                    ' Reached only after a complete fill, so failed queries are never cached.
                    CacheItemList.Add(myCacheEntry)

                    myCacheEntry.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    myCacheEntry.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    myCacheEntry.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the open succeeded.
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' A failed query returns at once and skips the max-rows handler.
                If Not myCacheEntry.Success Then
                    Return myCacheEntry
                End If
            End If

            If myCacheEntry.IsMaxRows Then
                ' Also invoked on cache hits, because a cached entry keeps its IsMaxRows flag.
                APSV.HandleDALIsMaxRows?.Invoke(myCacheEntry)
            End If

            Return myCacheEntry
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
