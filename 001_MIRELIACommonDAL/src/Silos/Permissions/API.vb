Imports System.Collections.Concurrent
Imports MIRELIA.Common.Helpers

Namespace Silos.Permissions

  ''' <summary>
  ''' Runs usp_Permissions_GetPermissions and keeps each loaded result in CacheItemList until it
  ''' expires. Callers receive filtered copies.
  ''' </summary>
  Public Class API
    
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    Friend Property CacheItemList      As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName            As String = "Permissions"

    ''' <summary>
    ''' Returns False when no item has the id and also when several do. The ids are Date.Now.Ticks
    ''' values taken at load time.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList
                Where item.CacheItemID = id).Count = 1

      End Get
    End Property

    Sub New(ByVal appDbCredentials As Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal UserRoleID As Integer? = Nothing) As CacheItem

      Dim requestItem = New CacheItem(UserRoleID)

      With requestItem

        .ProcName       = "usp_Permissions_GetPermissions"
        .RootName       = "Permissions"
        .RootDisplayName  = "Permissions"

        Dim webUserName As String = Nothing

        'core code
        APSV.LastActivityDateTime = Date.Now
        Try

          '***************************************************************
          '1. Runs on every cache request. Removes any expired cache items to
          '   protect against the cache becoming too large.
          For i As Integer = 1 To CacheItemList.Count
            Dim takenItem As CacheItem = Nothing
            If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
          Next

          '2. Get the cache item from the list and verify it.
          '   This cache manager seeks out the most recent cache item (i.e.
          '   CacheItem with the latest expiry date) whose UserRoleID matches
          '   the request using GeneralHelpers.ExactMatch, and this record is
          '   returned if successful.
          For Each cachedItem In (From item In CacheItemList
                            Order By item.ExpiryDateTime Descending)
            ' A capped item holds only the first MaxRows rows, so it is reused only for the exact
            ' same role. An uncapped item loaded without a UserRoleID is reused for any role and
            ' narrowed afterwards by ApplyLinq.
            If cachedItem.IsMaxRows Then
              If GeneralHelpers.ExactMatch(cachedItem.UserRoleID, UserRoleID) Then 
                requestItem = cachedItem
                Exit For
              End If
            ElseIf cachedItem.UserRoleID Is Nothing OrElse
                   GeneralHelpers.ExactMatch(cachedItem.UserRoleID, UserRoleID) Then
                requestItem = cachedItem
                Exit For
            End If
          Next

          '3. If the cacheItem cannot be found in the list then a new cache
          '   item is created, populated with data from the db and added to
          '   the CacheItemList.
          If requestItem.MasterData Is Nothing Then

            .CacheItemID       = Date.Now.Ticks
            .QueryTimeout      = APSV.DataLayer.GetQueryTimeout(2177)
            .CacheExpiryMins     = APSV.DataLayer.GetCacheExpiryMins(2177)
            .MaxRows          = APSV.DataLayer.GetMaxRows(2177)

            Dim conn      As New Framework.Connection
            Dim command         As SqlClient.SqlCommand
            Dim adapter       As New SqlClient.SqlDataAdapter
            Dim loadedData      As New DataTable
            Dim dalStart        As Long = Date.Now.Ticks

            'Run the db interaction procedure
            .Parameters = .SQLParameters
            Try
              APSV.ShowDALHourGlass?.Invoke
              If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                             _appDbCredentials.UserName, _appDbCredentials.Password) Then
                Throw New Exception(conn.ConnectionError)
              End If

              command           = New SqlClient.SqlCommand With {.Connection    = conn.Conn,
                                                              .CommandType     = CommandType.StoredProcedure,
                                                              .CommandTimeout  = requestItem.QueryTimeout,
                                                              .CommandText     = requestItem.ProcName}
              command.Parameters.AddRange(.SQLParameters.ToArray)
              adapter.SelectCommand = command
              'db vulnerability
              loadedData.BeginLoadData()
              adapter.Fill(loadedData)
              loadedData.EndLoadData()
              'db vulnerability
              Dim totalRows As Integer = loadedData.Rows.Count
              ' Example: with MaxRows 500 and 620 rows loaded, the first 500 rows are kept and
              ' IsMaxRows is set.
              If totalRows > .MaxRows Then
                .IsMaxRows = True
                loadedData = If(.MaxRows <= 0, loadedData.Clone(), (From row In loadedData.AsEnumerable Take .MaxRows).CopyToDataTable)
              End If
              .MasterData = loadedData
              ' The item is cached only when the load gets this far. If an exception occurs,
              ' nothing is added, so the next call queries the database again.
              CacheItemList.Add(requestItem)
              requestItem.Finalise(webUserName, dalStart, , , ,
                                 False)
            Catch sqlEx As SqlClient.SqlException
              requestItem.Finalise(webUserName, dalStart, , , sqlEx,
                                 False)
            Catch ex As Exception
              requestItem.Finalise(webUserName, dalStart, , ex, ,
                                 False)

            Finally
              conn?.CloseConn()
              conn.Dispose()
              adapter.Dispose()
            End Try
            ' A failed load returns the unfiltered request item with its Finalise result and skips
            ' the max-rows handler.
            If Not requestItem.Success Then Return requestItem
          End If

          'IsMaxRows test
          If requestItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(requestItem)

          'Linq filter on input parameters and fields
          Return requestItem.ApplyLinq(UserRoleID)
        Finally
          ' Runs on every call, including cache hits where ShowDALHourGlass was never invoked.
          APSV.HideDALHourGlass?.Invoke
        End Try

      End With

    End Function

  End Class
End Namespace
