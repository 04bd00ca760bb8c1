Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.ActionPriority

Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials

  ' Property to maintain the cache
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "ActionPriority"

  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one cached item has this id; no match or a duplicate id both give
      ' False.
      Return (From item In CacheItemList
              Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ' Gets a record from the database, then locally sorts/ filters
  Public Function [Get]() As CacheItem
    ' A fresh item that is used only if no cached item is found below; a null MasterData is what
    ' triggers the database fetch.
    Dim cacheItem As CacheItem = New CacheItem
    cacheItem.ProcName = "usp_GetActionPriority"
    cacheItem.RootName = "ActionPriority"
    cacheItem.RootDisplayName = "ActionPriority"
    Dim webUserName As String = Nothing
    ' Recorded on every call, including ones served from the cache.
    APSV.LastActivityDateTime = Date.Now

    Try  ' Show the hourglass

      ' Remove all the items which are out of date
      For index As Integer = 1 To CacheItemList.Count
        Dim keptItem As CacheItem = Nothing
        If CacheItemList.TryTake(keptItem) AndAlso keptItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(keptItem)
      Next

      ' Get the most recent item
      For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        cacheItem = cachedItem
        Exit For
      Next

      ' If the data is not available in the Cache take it from the database
      If cacheItem.MasterData Is Nothing Then
        ' Ticks are 100 ns units, so items created at different times get different ids.
        cacheItem.CacheItemID = Date.Now.Ticks
        cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2156)
        cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2156)
        cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(2156)
        Dim conn As Connection = New Connection
        Dim command As SqlClient.SqlCommand
        Dim adap As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
        Dim table As DataTable = New DataTable
        Dim startTicks As Long = DateTime.Now.Ticks

        ' Add the Parameters to the Parameter Collection
        cacheItem.Parameters = cacheItem.SQLParameters
        Try
          ' Shown only when the database is actually queried.
          APSV.ShowDALHourGlass?.Invoke
          ' Open the Connection to the database
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            ' Thrown inside this Try, so a failed connection becomes a failed item, not an
            ' exception to the caller.
            Throw New Exception(conn.ConnectionError)
          End If

          ' Setup the Command Object
          command = New SqlClient.SqlCommand With {
           .Connection = conn.Conn,
           .CommandType = CommandType.StoredProcedure,
           .CommandTimeout = cacheItem.QueryTimeout,
           .CommandText = cacheItem.ProcName
          }

          ' Add Parameters
          command.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

          ' Setup the Adapter
          adap.SelectCommand = command

          ' Load the table from the database
          table.BeginLoadData()

          adap.Fill(table)

          table.EndLoadData()

          ' Check MaxRows
          If table.Rows.Count > cacheItem.MaxRows Then
            cacheItem.IsMaxRows = True
            ' Keeps the first MaxRows rows; e.g. MaxRows 500 and 750 rows fetched keeps 500, with
            ' IsMaxRows True.
            table = If(CInt(cacheItem.MaxRows) <= 0, table.Clone(), table.AsEnumerable.Take(CInt(cacheItem.MaxRows)).CopyToDataTable)
          End If

          ' Populate the cacheItem with the MasterData and the Parameters, as well as add the cacheItem to the CacheItemList
          cacheItem.MasterData = table
          ' Only a fetch that gets this far is cached. If it fails earlier, the item is not added
          ' and the next call queries again.
          CacheItemList.Add(cacheItem)

          cacheItem.Finalise(webUserName, startTicks)
        Catch ex As SqlClient.SqlException
          ' Finalise the Item
          cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
        Catch ex As Exception
          ' Finalise the Item
          cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing)
        Finally
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          adap.Dispose()
        End Try
        ' A failed fetch returns before the max-rows handler.
        If Not cacheItem.Success Then Return cacheItem
      End If

      If cacheItem.IsMaxRows Then ' Handle Max Rows
        ' Also runs for cached items, so every read of a truncated result reaches the handler.
        APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
      End If

      Return cacheItem

    Finally  ' Hide the hourglass
      ' Runs on every exit, including cache hits where the hourglass was never shown.
      APSV.HideDALHourGlass?.Invoke
    End Try

  End Function

End Class

End Namespace
