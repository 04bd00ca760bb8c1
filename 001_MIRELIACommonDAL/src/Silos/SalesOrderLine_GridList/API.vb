' Serves sales order line grid data for one sales order and keeps fetched tables in an in-memory
' cache shared by every call on an API instance. Get first drops expired cache entries. It then
' reuses the entry with the latest expiry whose SalesOrderID matches. Only when nothing is reused
' does it run the stored procedure, trim the rows to the configured maximum and add the new entry
' to the cache. The returned item is the cached object itself, so callers share its table with
' later calls.
Imports MIRELIA.Common.Helpers

Namespace Silos.SalesOrderLine_GridList

Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Entries stay here until a later Get finds them expired; a BlockingCollection wraps a
    ''' concurrent queue by default, and the purge loop in Get depends on that first-in, first-out
    ''' order.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_GridList"

    ''' <summary>
    ''' True only when exactly one entry carries this id; ids are the tick count taken when the
    ''' entry was queried, so two entries stamped in the same tick make this False.
    ''' </summary>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList
            Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem
        Dim result As CacheItem = New CacheItem(SalesOrderID)
        result.ProcName = "usp_GetSalesOrderLine_GridList"
        result.RootName = "SalesOrderLine_GridList"
        result.RootDisplayName = "SalesOrderLine_GridList"
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            ' The bound is read once, so each entry present at the start is taken from the front
            ' once and put back at the end only if it has not expired; expired entries are
            ' dropped.
            For i As Integer = 1 To CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
            Next
            ' Latest expiry comes first, so the most recently loaded match wins; both branches
            ' require a SalesOrderID match through GeneralHelpers.ExactMatch, so a truncated entry
            ' is reused on the same terms as a full one.
            For Each cached As CacheItem In (From item As CacheItem In CacheItemList
                                                    Order By item.ExpiryDateTime Descending)
                If cached.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cached.SalesOrderID, SalesOrderID) Then
                        result = cached
                        Exit For
                    End If
                Else
                    If Not GeneralHelpers.ExactMatch(cached.SalesOrderID, SalesOrderID) Then
                        Continue For
                    End If

                    result = cached
                    Exit For
                End If
            Next
            ' A reused entry already holds MasterData, so this branch runs only when nothing was
            ' picked from the cache.
            If result.MasterData Is Nothing Then
                ' The tick count becomes the entry's id, the value CacheExists looks up.
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15143)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15143)
                result.MaxRows = APSV.DataLayer.GetMaxRows(15143)
                Dim sqlConnection As New DAL.Framework.Connection()
                Dim sqlCmd As SqlClient.SqlCommand
                Dim sqlDa = New SqlClient.SqlDataAdapter()
                Dim dTbl As New DataTable()
                Dim execStartTicks As Long = Date.Now.Ticks
                ' The parameters are recorded on the item before the query runs, so they are
                ' present even when the query fails.
                result.Parameters = result.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' Raised here so that a failed open is reported through the general
                        ' Exception handler below.
                        Throw New Exception(sqlConnection.ConnectionError)
                    End If
                    sqlCmd = New SqlClient.SqlCommand()
                    sqlCmd.Connection = sqlConnection.Conn
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.CommandTimeout = result.QueryTimeout
                    sqlCmd.CommandText = result.ProcName
                    sqlCmd.Parameters.AddRange(result.SQLParameters.ToArray())
                    sqlDa.SelectCommand = sqlCmd
                    dTbl.BeginLoadData()
                    sqlDa.Fill(dTbl)
                    dTbl.EndLoadData()
                    Dim rowCount As Integer = dTbl.Rows.Count
                    ' MaxRows is nullable; with no value the comparison yields Nothing and no cap
                    ' applies. With MaxRows 500 and 620 rows fetched, the first 500 are kept and
                    ' IsMaxRows is set. With MaxRows 0 only the schema is kept, since
                    ' CopyToDataTable throws on an empty sequence.
                    If rowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dTbl = If(result.MaxRows.Value <= 0, dTbl.Clone(), dTbl.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable())
                    End If
                    result.MasterData = dTbl
                    ' Only loads that got this far reach the cache; an exception above skips this
                    ' line.
                    CacheItemList.Add(result)
                    result.Finalise(webUserName, execStartTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlClient.SqlException
                    result.Finalise(webUserName, execStartTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, execStartTicks, Nothing, ex, Nothing, False)
                Finally
                    sqlConnection?.CloseConn()
                    sqlConnection.Dispose()
                    sqlDa.Dispose()
                End Try
                ' A failed load returns here without raising the max-rows handler.
                If Not result.Success Then
                    Return result
                End If
            End If
            ' Raised for reused truncated entries as well as freshly loaded ones.
            If result.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(result)
            End If
            Return result
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

End Namespace
