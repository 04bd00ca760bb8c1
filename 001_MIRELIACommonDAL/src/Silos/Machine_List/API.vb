' Serves machine list queries from an in-memory cache of DataTables keyed by search text, client,
' confirmed-order flag and order number. Get first removes expired entries, then looks for a
' cached entry that can answer the request. If none is found, it runs usp_GetMachine_List, cuts
' the result to the configured row limit and caches it. A successful call always ends with
' ApplyLinq, which hands the caller a filtered copy rather than the cached table. APSV callbacks
' are raised to show and hide the hourglass and to report truncated results.
Imports MIRELIA.Common.Helpers

Namespace Silos.Machine_List

    Public Class API

        ''' <summary>
        ''' Supplies the server, database and login for every connection that Get opens.
        ''' </summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>
        ''' Shared by all Get calls on this instance. It holds one entry for each loaded query
        ''' result that has not yet expired.
        ''' </summary>
        Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String

        ''' <summary>
        ''' Counts entries with the given ID and returns True only when exactly one matches, so an
        ''' ID held by two entries reports False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim count As Integer = (From item In CacheItemList
                                        Where item.CacheItemID = id).Count
                Return count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            MyBase.New()
            CacheItemList = New Collections.Concurrent.BlockingCollection(Of CacheItem)
            CacheName = "Machine_List"
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional DBSearchText As String = Nothing, Optional ClientID As Integer? = Nothing, Optional IsConfirmedOrder As Boolean = False, Optional OrderNo As String = Nothing) As CacheItem
            '
            Dim item As New CacheItem(DBSearchText, ClientID, IsConfirmedOrder, OrderNo)
            item.ProcName = "usp_GetMachine_List"
            item.RootName = "Machine_List"
            item.RootDisplayName = "Machine_List"
            '
            Dim webUserName As String = Nothing
            '
            APSV.LastActivityDateTime = Date.Now
            '
            Try
                '
                'remove any expired items
                '
                Dim expiredItems As CacheItem
                ' The loop bound is read once, so each entry present at the start is taken once.
                ' Entries that have not expired go back into the collection; expired ones are
                ' dropped. Example: with 3 entries, one of them expired, 2 remain.
                For remaining As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(expiredItems) AndAlso expiredItems.ExpiryDateTime > Date.Now Then CacheItemList.Add(expiredItems)
                Next
                '
                'reset the higher level item if a cache exists
                '
                Dim higherLevelItem As CacheItem
                Dim higherLevelItemClientID As Integer?
                ' Newest expiry first, so when several entries could serve the request, the most
                ' recently loaded one is used.
                For Each higherLevelItem In CacheItemList.OrderByDescending(Function(item1) item1.ExpiryDateTime)
                    '
                    If higherLevelItem.IsMaxRows Then
                        '
                        If GeneralHelpers.ExactMatch(higherLevelItem.DBSearchText, DBSearchText) AndAlso
                           GeneralHelpers.ExactMatch(higherLevelItem.ClientID, ClientID) AndAlso
                           GeneralHelpers.ExactMatch(higherLevelItem.IsConfirmedOrder, IsConfirmedOrder) AndAlso
                           GeneralHelpers.ExactMatch(higherLevelItem.OrderNo, OrderNo) Then
                            '
                            item = higherLevelItem
                            ' A truncated table is missing rows, so it is reused only when all
                            ' four criteria match exactly.
                            Exit For
                            '
                        End If
                    Else
                        '
                        If higherLevelItem.DBSearchText <> DBSearchText Then Continue For
                        '
                        higherLevelItemClientID = higherLevelItem.ClientID
                        ' A cached entry without a client holds rows for all clients, so it can
                        ' serve any client request; ApplyLinq then narrows the rows.
                        If higherLevelItemClientID.HasValue Then
                            If Not GeneralHelpers.ExactMatch(higherLevelItem.ClientID, ClientID) Then
                                Continue For
                            Else
                                '
                            End If
                        Else
                            '
                        End If
                        '
                        If higherLevelItem.IsConfirmedOrder Then
                            ' A cached True entry holds only confirmed orders and serves only True
                            ' requests, while a False entry holds both kinds. Example: a cache
                            ' entry ("abc", Nothing, False, Nothing) serves the request ("abc", 7,
                            ' True, Nothing).
                            If higherLevelItem.IsConfirmedOrder <> IsConfirmedOrder Then
                                Continue For
                            Else
                                '
                            End If
                        Else
                            '
                        End If
                        '
                        If higherLevelItem.OrderNo <> OrderNo Then
                            Continue For
                        Else
                            '
                        End If
                        '
                        item = higherLevelItem
                        ' The request item is replaced with the cached one, which keeps its own
                        ' criteria. The request's client and flag still reach ApplyLinq as
                        ' arguments.
                        Exit For
                        '
                    End If
                Next
                '
                If item.MasterData Is Nothing Then
                    '
                    'get the datatable if a cache does not exist
                    '
                    item.CacheItemID = Date.Now.Ticks
                    '
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15139)
                    ' The timeout, expiry and row-limit settings all use the same key.
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15139)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(15139)
                    '
                    Dim conn As New Framework.Connection
                    Dim cmd As SqlClient.SqlCommand
                    Dim sqlAdapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    ' The start time, in ticks, is passed to Finalise.
                    Dim timeInMs As Long = Date.Now.Ticks
                    '
                    item.Parameters = item.SQLParameters
                    '
                    Try
                        '
                        APSV.ShowDALHourGlass?.Invoke()
                        '
                        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(conn.ConnectionError)
                        End If
                        '
                        cmd = New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }
                        ' A fresh parameter set is read here because a SqlParameter can belong to
                        ' only one command's collection.
                        cmd.Parameters.AddRange(item.SQLParameters.ToArray)
                        '
                        sqlAdapter.SelectCommand = cmd
                        '
                        dt.BeginLoadData()
                        ' Loading between BeginLoadData and EndLoadData suspends notifications,
                        ' index upkeep and constraint checks until the fill is done.
                        sqlAdapter.Fill(dt)
                        dt.EndLoadData()
                        '
                        Dim dataRows = dt.Rows.Count
                        '
                        If dataRows > item.MaxRows Then
                            '
                            item.IsMaxRows = True
                            ' Example: with MaxRows 500 and 620 rows, the first 500 are kept and
                            ' IsMaxRows is set. With MaxRows 0 or less, Clone gives an empty table
                            ' with the same columns, because CopyToDataTable throws on an empty
                            ' sequence.
                            dt = If(item.MaxRows <= 0, dt.Clone(), dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable)
                            '
                        Else
                            '
                        End If
                        '
                        item.MasterData = dt
                        ' Only a load that reached this line is cached. A failed query is reported
                        ' through Finalise and never added.
                        CacheItemList.Add(item)
                        '
                        item.Finalise(webUserName, timeInMs, Nothing, Nothing, Nothing, False)
                        '
                    Catch sqlEx As SqlClient.SqlException
                        '
                        item.Finalise(webUserName, timeInMs, Nothing, Nothing, sqlEx, False)
                        '
                    Catch ex As Exception
                        '
                        item.Finalise(webUserName, timeInMs, Nothing, ex, Nothing, False)
                        '
                    Finally
                        ' Runs on success and on failure, so the connection and adapter are
                        ' released whether or not the fill threw.
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        sqlAdapter.Dispose()
                    End Try
                    '
                    If item.Success Then
                        'carry on
                    Else
                        ' The failed item is returned unfiltered, without ApplyLinq or the
                        ' max-rows callback.
                        Return item
                    End If
                Else
                    'carry on
                End If
                '
                If item.IsMaxRows Then
                    ' This fires for a truncated result whether it was just loaded or reused from
                    ' the cache.
                    APSV.HandleDALIsMaxRows?.Invoke(item)
                Else
                    'carry on
                End If
                '
                'apply master filters and bind data here
                '
                Return item.ApplyLinq(ClientID, IsConfirmedOrder)
                '
            Finally
                ' Runs on every path, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try
            '
        End Function

    End Class
End Namespace
