' Runs usp_System_GetLocalDateTime and keeps its result in an in-process cache shared by
' CacheExists and Get. Get first drops expired entries, then returns the entry with the latest
' expiry. Only when none is left does it open a connection, run the procedure, cap the rows, cache
' the new entry and finalise it. The hourglass callbacks bracket the query, and the max-rows
' callback runs for any returned item marked truncated, fresh or cached.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Linq
Imports System.Threading
Imports MIRELIA.Common.Helpers

Namespace Silos.LocalDateTime
  Public Class API
    ''' <summary>
    ''' Passed to OpenConn on every query; set once in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' BlockingCollection's default store is a queue, so the expiry sweep in Get meets each item
    ''' once, in the order added.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "LocalDateTime"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match, or two items sharing the same
    ''' tick value, give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Dim result = (From item In Me.CacheItemList
                  Where item.CacheItemID = id).Count
        Return (result = 1)
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
      '-------------------------------------------------------------------------------------------'
      _appDbCredentials = appDbCredentials
      '-------------------------------------------------------------------------------------------'
    End Sub

    ''' <summary>
    ''' Takes no arguments, so any cached item can answer any call.
    ''' </summary>
    Public Function [Get]() As CacheItem
      '-------------------------------------------------------------------------------------------'
      '...create a new retrieval item
      Dim result As New CacheItem
      result.ProcName = "usp_System_GetLocalDateTime"
      result.RootName = "LocalDateTime"
      result.RootDisplayName = "LocalDateTime"
      '-------------------------------------------------------------------------------------------'
      Dim webUserName As String = Nothing
      ' Recorded on every call, cache hit or not.
      APSV.LastActivityDateTime = DateTime.Now
      '-------------------------------------------------------------------------------------------'
      Try
        '-------------------------------------------------------------------------------------------'
        '...remove & dispose of expired cache items
        For i As Integer = 1 To Me.CacheItemList.Count
          Dim taken As CacheItem = Nothing
          If Me.CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(taken)
        Next
        '-------------------------------------------------------------------------------------------'
        '...get any cache item after removing expired items
        '...derive the active CacheItem
        For Each item In Me.CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
          result = item
          Exit For
        Next
        '-------------------------------------------------------------------------------------------'
        '...is there any master data (valid or invalid)
        If result.MasterData Is Nothing Then
          '-------------------------------------------------------------------------------------------'
          '...assign a new cacheItemId
          result.CacheItemID = Date.Now.Ticks
          '-------------------------------------------------------------------------------------------'
          '...Query timeout
          result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(19001)
          '...Cache expiry
          result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(19001)
          '...Max rows
          result.MaxRows = APSV.DataLayer.GetMaxRows(19001)
          '-------------------------------------------------------------------------------------------'
          Dim conn As New Framework.Connection
          ' Timeout, cache lifetime and row cap were just read from the data layer, all with the
          ' same key.
          Dim cmd As SqlClient.SqlCommand = Nothing
          Dim da As New SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          ' Start time handed to Finalise whatever the outcome.
          Dim timeIn As Long = Date.Now.Ticks
          '-------------------------------------------------------------------------------------------'
          result.Parameters = result.SQLParameters
          '-------------------------------------------------------------------------------------------'
          Try
            '-------------------------------------------------------------------------------------------'
            APSV.ShowDALHourGlass?.Invoke
            '#################################################################################################################
            '...new connection
            If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            '-------------------------------------------------------------------------------------------'
            cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
            ' SQLParameters builds a new list here, separate from the one stored in
            ' result.Parameters; for this silo it is empty, so the procedure gets no arguments.
            cmd.Parameters.AddRange(result.SQLParameters.ToArray)
            da.SelectCommand = cmd
            '-------------------------------------------------------------------------------------------'
            dt.BeginLoadData()
            ' BeginLoadData suspends notifications, index upkeep and constraints while Fill loads
            ' rows, and EndLoadData restores them.
            da.Fill(dt)
            dt.EndLoadData()
            '#################################################################################################################
            Dim rowCount As Integer = dt.Rows.Count
            '-------------------------------------------------------------------------------------------'
            If rowCount > result.MaxRows Then
              ' E.g. MaxRows 500 and 750 rows: the first 500 are kept and IsMaxRows is set.
              ' With MaxRows 0, an empty table with the same columns is kept.
              result.IsMaxRows = True
              '...apply the max row filter to the data
              dt = If(result.MaxRows <= 0, dt.Clone(), (From row In dt
                    Select row).Take(result.MaxRows).CopyToDataTable)
            End If
            ' The item is cached before Finalise and only if fetching and truncation succeeded; an
            ' earlier exception skips the Add, so the next call queries again.
            result.MasterData = dt
            CacheItemList.Add(result)
            '-------------------------------------------------------------------------------------------'
            '...cache the result
            result.Finalise(webUserName, timeIn, Nothing, Nothing, Nothing, False)
            '-------------------------------------------------------------------------------------------'
          Catch sEx As SqlClient.SqlException
            ' Errors are not rethrown; SQL and other exceptions go to different Finalise arguments
            ' and reach the caller through the returned item.
            result.Finalise(webUserName, timeIn, Nothing, Nothing, sEx, False)
          Catch ex As Exception
            result.Finalise(webUserName, timeIn, Nothing, ex, Nothing, False)
          Finally
            ' Runs on every path, closing and disposing the connection and adapter.
            If conn IsNot Nothing Then conn.CloseConn()
            conn.Dispose()
            da.Dispose()
          End Try
          '-------------------------------------------------------------------------------------------'
          If Not result.Success Then Return result
          '-------------------------------------------------------------------------------------------'
        End If
        '-------------------------------------------------------------------------------------------'
        '....if max rows is reached then log & notify
        If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
        '-------------------------------------------------------------------------------------------'
        Return result
        '-------------------------------------------------------------------------------------------'
      Finally
        ' Runs on every exit, including cache hits where the hourglass was never shown.
        APSV.HideDALHourGlass?.Invoke
      End Try
    End Function

  End Class

End Namespace
