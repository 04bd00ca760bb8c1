' Serves machine rows for sales order lines, keyed by an optional sales order ID. It answers from
' an in-memory list of earlier results when one matches, and otherwise runs a stored procedure.
' Get first drops expired entries, then scans the rest latest-expiry first for a matching ID. Only
' on a miss does it open a connection, fill a DataTable, trim it to the configured row limit and
' add the result to the list. The list, the credentials and the cache name belong to the instance,
' so each API object keeps its own cache. Hourglass callbacks on APSV bracket the work, and
' Finalise is called on success and in both catch paths.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.SalesOrderLine_Machine
Public Class API

#Region " Class Definition "

#Region " Fields "

    ''' <summary>
    ''' Supplied once by the constructor; every cache miss in Get opens its connection with these
    ''' values.
    ''' </summary>
    ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region " Properties "

    ''' <summary>
    ''' Holds this instance's cached results. Get prunes expired entries from it and appends each
    ''' item whose query got as far as setting MasterData.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one stored item carries the given ID. The IDs are tick values
            ' that Get stamps on each miss.
            Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)

        Me.CacheItemList = New BlockingCollection(Of CacheItem)
        Me.CacheName = "SalesOrderLine_Machine"

        _appDbCredentials = appDbCredentials

    End Sub

#End Region

#End Region

#Region " Methods "

#Region " Standard Calls "

    ''' <summary>
    ''' The ID is both the cache key and the procedure's only parameter, so repeated calls with the
    ''' same ID can share one query result.
    ''' </summary>
    Public Function [Get](Optional ByVal SalesOrderID As Integer? = Nothing) As CacheItem

        'init
        Dim newCacheItem As New CacheItem(SalesOrderID)
        ' These names are fixed for this silo and go with the item to Finalise and to the max-rows
        ' callback.
        newCacheItem.ProcName = "usp_GetSalesOrderLine_Machine"
        newCacheItem.RootName = "SalesOrderLine_Machine"
        newCacheItem.RootDisplayName = "SalesOrderLine_Machine"

        'def
        Dim webUserName As String = Nothing

        'activity
        APSV.LastActivityDateTime = DateTime.Now

        ' The outer Finally hides the hourglass on every exit, including cache hits, where no show
        ' call was made.
        Try

            'remove expired cached items
            For i As Integer = 1 To Me.CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                ' A default BlockingCollection is FIFO, so taking Count items and re-adding the
                ' unexpired ones visits each entry once. With three entries and one expired, three
                ' are taken and two go back. If TryTake fails, AndAlso skips the Add.
                If Me.CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(takenItem)
            Next

            'see if a cached version exists
            For Each cachedItem As CacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)

                'if new search returns max rows then must find exact match to return cachedItem
                If cachedItem.IsMaxRows Then
                    ' Entries are visited latest expiry first, so the freshest match wins. A
                    ' truncated entry is reused only for the identical ID.
                    If GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                        newCacheItem = cachedItem
                        Exit For
                    End If
                    Continue For
                End If

                'otherwise simply return any other exact matched search
                If Not GeneralHelpers.ExactMatch(cachedItem.SalesOrderID, SalesOrderID) Then
                    Continue For
                End If

                newCacheItem = cachedItem
                Exit For

            Next

            'no cached item
            If newCacheItem.MasterData Is Nothing Then

                'timings
                newCacheItem.CacheItemID = DateTime.Now.Ticks
                ' One shared identifier reads this procedure's timeout, cache expiry minutes and
                ' row limit from the data layer.
                newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15883)
                newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15883)
                newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(15883)

                'db vars
                Dim dbConnectionPool As New Connection
                Dim dbCommand As SqlCommand
                Dim dbDataAdapter As New SqlDataAdapter
                Dim dbDataTable As New DataTable

                'activity
                Dim executionCode As Long = DateTime.Now.Ticks

                'parameters
                newCacheItem.Parameters = newCacheItem.SQLParameters

                Try

                    'show progress
                    APSV.ShowDALHourGlass?.Invoke()

                    'open conn
                    If Not dbConnectionPool.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes a plain Exception, so it lands in the general
                        ' catch rather than the SqlException one.
                        Throw New Exception(dbConnectionPool.ConnectionError)
                    End If

                    'init command
                    dbCommand = New SqlCommand With {.Connection = dbConnectionPool.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = newCacheItem.QueryTimeout, .CommandText = newCacheItem.ProcName}
                    ' SQLParameters builds a new list on each read, so the command gets its own
                    ' list rather than the one stored in Parameters.
                    dbCommand.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

                    'execute command
                    dbDataAdapter.SelectCommand = dbCommand
                    ' BeginLoadData turns off notifications, index upkeep and constraints while
                    ' Fill runs; EndLoadData turns them back on.
                    dbDataTable.BeginLoadData()
                    dbDataAdapter.Fill(dbDataTable)
                    dbDataTable.EndLoadData()

                    'create DT and ensure max rows applied
                    Dim totalActualRows As Integer = dbDataTable.Rows.Count
                    ' IsMaxRows marks the data as incomplete. That restricts later reuse to the
                    ' exact same ID and triggers the max-rows callback below.
                    If totalActualRows > newCacheItem.MaxRows Then
                        newCacheItem.IsMaxRows = True
                        ' With MaxRows 500 and 620 rows returned, the first 500 are kept. With
                        ' MaxRows zero or less, Clone yields an empty table with the same columns,
                        ' because CopyToDataTable throws on an empty sequence.
                        dbDataTable = If(CInt(newCacheItem.MaxRows) <= 0, dbDataTable.Clone(), dbDataTable.AsEnumerable.Take(CInt(newCacheItem.MaxRows)).CopyToDataTable)
                    End If

                    ' An item is stored only after MasterData is set here. A query that throws
                    ' earlier leaves nothing cached, so the next call queries again.
                    newCacheItem.MasterData = dbDataTable

                    'store
                    Me.CacheItemList.Add(newCacheItem)

                    'finalisation
                    newCacheItem.Finalise(webUserName, executionCode, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors and other errors go to different argument positions of Finalise;
                    ' the returned item's Success is checked right after.
                    newCacheItem.Finalise(webUserName, executionCode, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    newCacheItem.Finalise(webUserName, executionCode, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on success and failure alike, so the connection is closed and the
                    ' adapter disposed before Get returns.
                    dbConnectionPool?.CloseConn()
                    dbConnectionPool.Dispose()
                    dbDataAdapter.Dispose()
                End Try

                'return
                If Not newCacheItem.Success Then Return newCacheItem

            End If

            'handle max data
            If newCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)

            ' The item may be a shared cache entry, so a caller that changes its MasterData
            ' changes what later calls for the same ID receive.
            Return newCacheItem

        Finally

            'hide progress
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

#End Region

End Class
End Namespace
