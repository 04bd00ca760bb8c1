' Loads job type rows from usp_GetJobType and caches them in memory for each API instance. Get
' removes expired entries and reuses the entry with the latest expiry. Otherwise it queries the
' database, trims the rows to the configured cap, caches the item and records success or failure
' through Finalise. APSV delegates let the host show and hide a busy indicator and handle a capped
' result.
Imports System.Collections.Concurrent

Namespace Silos.JobType
Public Class API

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub 

    ''' <summary>
    ''' The default backing store is a ConcurrentQueue, so TryTake removes from the front and Add
    ''' appends at the back.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "JobType"
    ''' <summary>
    ''' Gives true only when exactly one entry carries this ID; IDs are taken from clock ticks.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
        Get
            Return (From row In CacheItemList WHERE row.CacheItemID = id).Count = 1
        End Get
    End Property
    
    Public Function [Get]() As CacheItem
        Dim cacheItem As New CacheItem With
            {
                .ProcName = "usp_GetJobType",
                .RootName = "JobType",
                .RootDisplayName = "JobType"
            }

        Dim webUserName As String = Nothing

    
        Common.Helpers.APSV.LastActivityDateTime = Date.Now
        Try
            'Flush Cache if entries have expired
            For i As Integer = 1 To CacheItemList.Count
                ' Iterates once per entry counted at the start, putting each taken item back only
                ' while its expiry is still in the future, so an entry expiring this instant is
                ' removed.
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            ' Selects the entry with the latest expiry; if the cache is empty, the new item above
            ' remains, with MasterData unset.
            For Each item As CacheItem In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
                cacheItem = item
                Exit For
            Next

            ' Items are added to the cache only after MasterData is assigned, so only a fresh item
            ' reaches this load.
            If cacheItem.MasterData Is Nothing Then
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(2248)
                cacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(2248)
                cacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(2248)

                Dim conn As New Framework.Connection

                Dim cmdData As SqlClient.SqlCommand
                Dim adpData As New SqlClient.SqlDataAdapter
                Dim dtbData As New DataTable

                Dim startTicks As Long = Date.Now.Ticks

                'Set the source data selection parameters
                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                    ' If the open fails, a plain Exception with the connection error goes to the
                    ' general handler below.
                    If Not conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    cmdData = New SqlClient.SqlCommand With
                                  {
                                      .Connection = conn.Conn,
                                      .CommandType = CommandType.StoredProcedure,
                                      .CommandTimeout = cacheItem.QueryTimeout,
                                      .CommandText = cacheItem.ProcName
                                  }

                    ' SQLParameters is empty here, so the procedure is called with no parameters.
                    cmdData.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
                    adpData.SelectCommand = cmdData

                    dtbData.BeginLoadData()
                    adpData.Fill(dtbData)
                    dtbData.EndLoadData()

                    Dim rowCount As Integer = dtbData.Rows.Count
                    ' For example, MaxRows 50 with 80 rows returned sets IsMaxRows and keeps the
                    ' first 50. A MaxRows of Nothing makes the comparison false, so no rows are
                    ' cut.
                    If rowCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        ' If MaxRows is 0, an empty table with the same columns is kept.
                        dtbData = If(cacheItem.MaxRows.Value <= 0, dtbData.Clone(), (From row In dtbData Take cacheItem.MaxRows.Value).CopyToDataTable)
                    End If
                    cacheItem.MasterData = dtbData

                    'Add cacheItem to cache
                    CacheItemList.Add(cacheItem)

                    ' Post process (set success, record end finish stamp, calc duration)
                    cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SqlException goes in the fifth argument and other exceptions in the fourth;
                    ' failures in open or fill happen before the Add, so the item stays out of the
                    ' cache.
                    cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    adpData.Dispose()
                End Try

                ' Success holds what Finalise recorded; a failed item returns without the max-rows
                ' callback.
                If Not cacheItem.Success Then
                    Return cacheItem
                End If
            End If

            ' Check the maxrow status on the cache item and handle if IsMaxRow = True
            If cacheItem.IsMaxRows Then
                ' A cached item keeps IsMaxRows, so the callback runs again every time it is
                ' reused.
                Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If

            ' Return the cache item
            Return cacheItem

        Finally
            ' Executes on every exit, including cache hits, where the show callback was never
            ' called.
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
