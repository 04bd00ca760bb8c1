' Serves order status rows through an in-memory cache held in a BlockingCollection, and calls the
' usp_GetOrderStatus stored procedure only when no unexpired entry exists. Each Get first drops
' expired entries, then reuses the entry that expires last. Otherwise it builds a new CacheItem,
' fills it from the database with timeout, expiry and row limits read from APSV.DataLayer, and
' adds it to the list. The APSV hour-glass and truncated-result delegates are called around this
' work, and every Get stamps APSV.LastActivityDateTime.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.OrderStatus
Public Class API

    ''' <summary>
    ''' Set once at construction and used on each cache miss to open the connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Counts the entries whose ID matches, so the result is True only for exactly one
            ' match; zero matches or duplicate IDs give False.
            Dim items As Integer = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
            Return items = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "OrderStatus"
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem

        ' Stays the result unless the loop below swaps in a cached entry; its MasterData is still
        ' Nothing, and that is what marks a miss at the check below.
        Dim CacheItem = New CacheItem With {.ProcName = "usp_GetOrderStatus",
                                            .RootName = "OrderStatus",
                                            .RootDisplayName = "OrderStatus"
                                            }

        Dim webUserName As String = Nothing

        ' set current last activity 
        APSV.LastActivityDateTime = DateTime.Now()

        Try

            ' EXPIRE ITEMS FROM CACHE WHERE APPLICABLE

            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' With the default queue this is a single rotation: the count is read once, and
                ' each entry is taken from the front and re-added at the back only while
                ' unexpired. With three entries, one of them expired, two remain in their old
                ' order. If TryTake finds the list empty, AndAlso stops before item is read.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            '' GET CACHED ITEM

            For Each item As CacheItem In CacheItemList _
                                              .OrderByDescending(Function(x) x.ExpiryDateTime)

                ' The procedure takes no parameters, so any surviving entry fits; ordering by
                ' expiry picks the one that lives longest.
                CacheItem = item
                Exit For

            Next

            If CacheItem.MasterData Is Nothing Then

                ' ADD NEW ITEM TO CACHE

                CacheItem.CacheItemID = System.DateTime.Now.Ticks
                ' The same key, 2184, is passed to all three settings lookups.
                CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2184)
                CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2184)
                CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(2184)

                Dim clsConnection As New Connection
                Dim command As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim table As New DataTable
                Dim queryStart As Long = DateTime.Now.Ticks

                'Handle parameters and correlations
                CacheItem.Parameters = CacheItem.SQLParameters

                Try

                    ' show hour glass
                    APSV.ShowDALHourGlass?.Invoke()

                    If Not clsConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(clsConnection.ConnectionError)
                    End If

                    command = New SqlCommand With
                        {
                            .Connection = clsConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = CacheItem.QueryTimeout,
                            .CommandText = CacheItem.ProcName
                        }

                    command.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = command

                    table.BeginLoadData()
                    adapter.Fill(table)
                    table.EndLoadData()

                    Dim recordCount = table.Rows.Count

                    ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
                    ' IsMaxRows is set. With MaxRows 0 and any rows returned, an empty table with the
                    ' same columns is kept.
                    If recordCount > CacheItem.MaxRows Then
                        CacheItem.IsMaxRows = True
                        table = If(CacheItem.MaxRows <= 0, table.Clone(), table.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable)
                    End If

                    CacheItem.MasterData = table
                    ' The item is added only after the fill succeeds, so a failed query leaves
                    ' nothing in the cache.
                    CacheItemList.Add(CacheItem)
                    CacheItem.Finalise(webUserName, queryStart)

                Catch ex As SqlException
                    ' SQL errors and other errors go to different optional parameters of Finalise.
                    CacheItem.Finalise(webUserName, queryStart, , , ex)
                Catch ex As Exception
                    CacheItem.Finalise(webUserName, queryStart, , ex)
                Finally

                    If clsConnection IsNot Nothing Then
                        clsConnection.CloseConn()
                    End If

                    clsConnection.Dispose()
                    adapter.Dispose()

                End Try

                If Not CacheItem.Success Then
                    Return CacheItem
                End If

            End If

            'Ensure cache item gets max rows (may be different to maxRows from call)

            If CacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
            End If

            Return CacheItem

        Finally

            ' hide hour glass
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class
End Namespace
