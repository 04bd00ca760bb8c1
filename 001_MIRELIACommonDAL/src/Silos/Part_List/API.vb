Imports Microsoft.VisualBasic.CompilerServices
Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers
Imports Newtonsoft.Json


Namespace Silos.Part_List
''' <summary>
''' Data access functions for Part_List in MIRELIA database
''' </summary>
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Part_List"

    ''' <summary>
    ''' True only when exactly one cached entry has this ID; no entry, or several with the same ID,
    ''' both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Initialise Part_List retrieval and cache handler using supplied database connection details
    ''' </summary>
    ''' <param name="appDbCredentials">
    ''' Server name, default database, user name and password for database to be used to find item.
    ''' </param>
    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Retrieve specified Part_Lists, populate a cache item object to save in (already populated) list.
    ''' </summary>
    Public Function [Get](Optional DBSearchText As String = Nothing,
                          Optional ClientID As Integer? = Nothing,
                          Optional MachineRangeID As Integer? = Nothing,
                          Optional OrderTypeID As Integer? = Nothing,
                          Optional IsActive As Boolean = False) As CacheItem
        Dim cacheItem As New CacheItem(DBSearchText,
                                       ClientID,
                                       MachineRangeID,
                                       OrderTypeID,
                                       IsActive)
        With cacheItem
            .ProcName = "usp_GetPart_List"
            .RootName = "Part_List"
            .RootDisplayName = "Part_List"
        End With
        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = Now

        ' The outer Finally hides the hourglass on every return, including cache hits where it was
        ' never shown.
        Try
            'Remove expired cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
            Next

            'Check for existing, cached data
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A truncated entry is reused only when every argument matches, since rows beyond
                ' MaxRows were dropped and a different request could need them.
                If item.IsMaxRows Then
                    'Max rows exist
                    If ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                            ExactMatch(item.ClientID, ClientID) AndAlso
                            ExactMatch(item.MachineRangeID, MachineRangeID) AndAlso
                            ExactMatch(item.OrderTypeID, OrderTypeID) AndAlso
                            ExactMatch(item.IsActive, IsActive) Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    'No max rows exist, but only exact matches are allowed (within validity period).
                    If item.DBSearchText <> DBSearchText Then Continue For
                    ' ClientID and MachineRangeID must match exactly because ApplyLinq does not
                    ' filter on them.
                    If Not ExactMatch(item.ClientID, ClientID) Then Continue For
                    If Not ExactMatch(item.MachineRangeID, MachineRangeID) Then Continue For
                    ' An entry cached without an order type serves any requested order type, and
                    ' one cached with IsActive False serves either setting; ApplyLinq narrows the
                    ' rows afterwards.
                    If item.OrderTypeID IsNot Nothing AndAlso Not ExactMatch(item.OrderTypeID, OrderTypeID) Then Continue For
                    If item.IsActive AndAlso
                        item.IsActive <> IsActive Then Continue For
                    cacheItem = item
                    Exit For
                End If
            Next

            ' A listed entry always has MasterData, because it is set before the Add below, so
            ' only a new request reaches the query.
            If cacheItem.MasterData Is Nothing Then 'Cache item has no data

                With cacheItem
                    ' These settings are read only on a cache miss; a reused entry keeps the
                    ' values it was fetched with.
                    .CacheItemID = Now.Ticks
                    .QueryTimeout = APSV.DataLayer.GetQueryTimeout(15884)
                    .CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15884)
                    .MaxRows = APSV.DataLayer.GetMaxRows(15884)
                End With

                Dim connection As New Connection
                Dim command As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim datatable As New DataTable
                Dim spStartTime As Long = Now.Ticks

                'Create a connection, using supplied credentials
                cacheItem.Parameters = cacheItem.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If connection.OpenConn(_appDbCredentials.Server,
                                       _appDbCredentials.Database,
                                       _appDbCredentials.UserName,
                                       _appDbCredentials.Password) = False Then Throw New Exception(connection.ConnectionError)

                    'Create command and add parameters
                    command = New SqlCommand With {
                        .Connection = connection.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }
                    command.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                    ' execute stored procedure and put output into a datatable
                    adapter.SelectCommand = command
                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' while the adapter fills the table.
                    datatable.BeginLoadData()
                    adapter.Fill(datatable)
                    datatable.EndLoadData()
                    Dim MasterDataRowCount = datatable.Rows.Count
                    ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows is set and the
                    ' first 500 rows are kept. With MaxRows of zero or less, an empty table with the
                    ' same columns is kept.
                    If MasterDataRowCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        datatable = If(cacheItem.MaxRows <= 0, datatable.Clone(), datatable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable)
                    End If
                    cacheItem.MasterData = datatable

                    ' A query that throws before this point leaves the cache list unchanged.
                    CacheItemList.Add(cacheItem)

                    cacheItem.Finalise(webUserName, spStartTime)

                Catch sqlEx As SqlClient.SqlException
                    ' Database errors are not rethrown; they reach the caller only through
                    ' Finalise and the returned item.
                    cacheItem.Finalise(webUserName, spStartTime, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    cacheItem.Finalise(webUserName, spStartTime, Nothing, ex, Nothing)
                Finally
                    connection?.CloseConn()
                    connection.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed item is returned as it is, without the max-rows handler or filtering.
                If Not cacheItem.Success Then Return cacheItem
            End If


            ' This also runs on cache hits, each time a truncated entry is served.
            If cacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            ' The cached entry keeps all fetched rows; the caller gets a new item holding a
            ' filtered copy.
            Return cacheItem.ApplyLinq(OrderTypeID, IsActive)
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
