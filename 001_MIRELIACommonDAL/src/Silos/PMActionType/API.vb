Imports Newtonsoft.Json
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Linq.Expressions

Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.Helpers

Namespace Silos.PMActionType

  ''' <summary>
  ''' Caches the result of usp_GetPMActionType; Get returns the cached item with the latest expiry
  ''' or reloads from the database.
  ''' </summary>
  Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "PMActionType"

    ''' <summary>
    ''' True only when exactly one cached item has this id; duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Dim CacheCount = (From item In CacheItemList
                Where item.CacheItemID = id).Count
        Return (CacheCount = 1)
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem
      Dim DataItem = New CacheItem
      DataItem.ProcName = "usp_GetPMActionType"
      DataItem.RootName = "PMActionType"
      DataItem.RootDisplayName = "PMActionType"

      Dim webUserName As String = Nothing

      'Track last activity date
      APSV.LastActivityDateTime = DateTime.Now

      Try
        For i As Integer = 1 To CacheItemList.Count
          Dim takenItem As CacheItem = Nothing
          If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
        Next
        ' Takes the item with the latest expiry; with none cached, DataItem keeps no MasterData
        ' and the load below runs.
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
          DataItem = item
          Exit For
        Next

        If DataItem.MasterData Is Nothing Then

          '(re)populate the cache data by executing the appropriate stored proc

          'Set DataItem identification info 
          DataItem.CacheItemID = DateTime.Now.Ticks
          ' Timeout, expiry and row limit are read under the same settings key on every reload.
          DataItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2199)
          DataItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2199)
          DataItem.MaxRows = APSV.DataLayer.GetMaxRows(2199)

          Dim cn As New Connection
          Dim cmd As SqlCommand
          Dim adp As New SqlDataAdapter
          Dim tbl As New DataTable
          Dim tsql = DateTime.Now.Ticks

          DataItem.Parameters = DataItem.SQLParameters

          Try
            APSV.ShowDALHourGlass?.Invoke()

            If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New Exception(cn.ConnectionError)
            Else
              'prepare database command that will be executed 
              cmd = New SqlCommand With {
                  .Connection = cn.Conn,
                  .CommandType = CommandType.StoredProcedure,
                  .CommandTimeout = DataItem.QueryTimeout,
                  .CommandText = DataItem.ProcName
              }
              cmd.Parameters.AddRange(DataItem.SQLParameters.ToArray)

              'fill the DataTable with data
              adp.SelectCommand = cmd
              ' Load mode suspends notifications and index upkeep while the adapter fills the
              ' table.
              tbl.BeginLoadData()
              adp.Fill(tbl)
              tbl.EndLoadData()

              'Check max row limit (if set) for any excesses
              Dim recCount As Integer = tbl.Rows.Count
              ' With MaxRows 500 and 620 rows returned, 500 are kept and IsMaxRows is set. A
              ' MaxRows of 0 with any rows keeps an empty table with the same columns.
              If recCount > DataItem.MaxRows Then
                DataItem.IsMaxRows = True
                '... and trim if necessary
                tbl = If(DataItem.MaxRows <= 0, tbl.Clone(), tbl.AsEnumerable.Take(DataItem.MaxRows).CopyToDataTable)
                'Actual handling of the database max row flag is done at the end of this function
              End If

              'Finally, assign the newly retrieved data into the cache item MasterData
              DataItem.MasterData = tbl
              ' Only a filled and trimmed table reaches the cache; a failed load is never added.
              CacheItemList.Add(DataItem)

            End If

            DataItem.Finalise(webUserName, tsql, Nothing, Nothing, Nothing, False)

          Catch sqlEx As SqlException
            DataItem.Finalise(webUserName, tsql, Nothing, Nothing, sqlEx, False)

          Catch ex As Exception
            DataItem.Finalise(webUserName, tsql, Nothing, ex, Nothing, False)

          Finally
            If cn IsNot Nothing Then
              cn.CloseConn()
            End If
            cn.Dispose()
            adp.Dispose()
          End Try
          ' A failed load returns here and skips the max-row handler; the outer Finally still
          ' hides the hourglass.
          If Not DataItem.Success Then Return DataItem
        End If

        'If there were excess rows above the limit, process the same
        If DataItem.IsMaxRows Then
          ' A cache hit on a trimmed item fires this handler again, on every Get.
          APSV.HandleDALIsMaxRows?.Invoke(DataItem)
        End If

      Finally
        ' Runs on every path, including cache hits where the hourglass was never shown.
        APSV.HideDALHourGlass?.Invoke()
      End Try

      Return DataItem
    End Function

  End Class

End Namespace
