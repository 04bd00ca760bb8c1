' Loads the IssueStatus list through a stored procedure that takes no arguments, and caches it for
' this instance. Get purges expired entries, then returns the remaining entry with the latest
' expiry if there is one. Otherwise it queries, trims to the configured row limit and caches the
' result. Finalise records success, errors and timing, and the hourglass callbacks on APSV bracket
' the work.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.IssueStatus
Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "IssueStatus"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Takes no key, so any unexpired cached item counts as a hit.
    ''' </summary>
    Public Function [Get]() As CacheItem
        Dim item As Silos.IssueStatus.CacheItem = New Silos.IssueStatus.CacheItem()
        item.ProcName = "usp_GetIssueStatus"
        item.RootName = "IssueStatus"
        item.RootDisplayName = "IssueStatus"
        Dim webUserName As String = Nothing
        LastActivityDateTime = Date.Now
        Try
            'purge expired cache items
            For i As Integer = 1 To CacheItemList.Count
                Dim oResult As CacheItem = Nothing
                ' Takes once each item present at the start and re-adds only those expiring after
                ' now.
                If CacheItemList.TryTake(oResult) AndAlso oResult.ExpiryDateTime > Date.Now Then CacheItemList.Add(oResult)
            Next

            ' With descending expiry, the first item is the most recently stored, and the loop
            ' takes it.
            For Each oResult As CacheItem In CacheItemList.OrderByDescending(Function(l) l.ExpiryDateTime)
                item = oResult
                Exit For
            Next
            ' Nothing here means the cache was empty after purging.
            If item.MasterData Is Nothing Then
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2231)
                item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2231)
                item.MaxRows = APSV.DataLayer.GetMaxRows(2231)

                Dim conn As New Connection
                Dim SQLCmd As SqlClient.SqlCommand
                Dim SQLDA As New SqlClient.SqlDataAdapter
                Dim DT As New DataTable
                Dim lngStartTicks As Long = Date.Now.Ticks
                ' SQLParameters is always an empty list for this silo, so the procedure runs
                ' without arguments.
                item.Parameters = item.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    SQLCmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                    SQLCmd.Parameters.AddRange(item.SQLParameters.ToArray)
                    SQLDA.SelectCommand = SQLCmd
                    DT.BeginLoadData()
                    SQLDA.Fill(DT)
                    DT.EndLoadData()
                    Dim intRows As Integer = DT.Rows.Count
                    ' Rows past MaxRows are dropped and the item is flagged: with MaxRows 500 and
                    ' 620 rows, the first 500 are kept. If MaxRows is 0, an empty table with the
                    ' same columns is kept.
                    If intRows > item.MaxRows Then
                        item.IsMaxRows = True
                        DT = If(item.MaxRows <= 0, DT.Clone(), DT.AsEnumerable().Take(item.MaxRows).CopyToDataTable)
                    End If
                    item.MasterData = DT
                    ' Cached only after the fill and trim succeed, so a failed load is tried again
                    ' on the next call.
                    CacheItemList.Add(item)

                    item.Finalise(webUserName, lngStartTicks)
                Catch sqlEx As SqlClient.SqlException
                    ' Errors are recorded, not rethrown; callers check Success.
                    item.Finalise(webUserName, lngStartTicks, , , sqlEx)
                Catch ex As Exception
                    item.Finalise(webUserName, lngStartTicks, , ex)
                Finally
                    conn.CloseConn()
                    conn.Dispose()
                    SQLDA.Dispose()
                End Try

                ' A failed load returns without raising the max-rows callback.
                If Not item.Success Then Return item
            End If

            If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)

            Return item
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
