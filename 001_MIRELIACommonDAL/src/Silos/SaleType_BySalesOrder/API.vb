' Fetches sale type rows for one sales order through a stored procedure and keeps them in a cache
' held by the API instance. Get removes expired entries from CacheItemList and reuses the matching
' entry with the latest expiry. Only when no entry matches does it query the database, cap the
' table at MaxRows and add the new item to the list. APSV callbacks show and hide an hourglass and
' are notified when a result was truncated.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports System.Data.SqlClient

Namespace Silos.SaleType_BySalesOrder
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

#Region "Cache"

    'Determine if the key to look at the cache for already exists
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one held item has the ID; duplicate IDs give False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
    'Need to be in the API
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SaleType_BySalesOrder"

#End Region


    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional SalesOrderID As Int32? = Nothing) As CacheItem
        Dim result As New CacheItem(SalesOrderID:=SalesOrderID) With {
            .ProcName = "usp_GetSaleType_BySalesOrder",
            .RootName = "SaleType_BySalesOrder",
            .RootDisplayName = "SaleType_BySalesOrder"
        }
        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try
            'Remove all expired cached queries
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Each item is taken off and added back only if it has not expired. The loop bound
                ' is read once, so each item present at the start is checked once.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next
            'Get the latest matching value
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' Entries are scanned newest expiry first, so the latest cached match wins.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                        result = item
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.SalesOrderID, SalesOrderID) Then
                        result = item
                        Exit For
                    End If
                End If
            Next

            ' True when nothing matched, since items enter the list only after MasterData is set.
            If result.MasterData Is Nothing Then
                ' The tick count serves as the ID that CacheExists looks up.
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(14963)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(14963)
                result.MaxRows = APSV.DataLayer.GetMaxRows(14963)
                Dim conn As New MIRELIA.Common.DAL.Framework.Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim start = Date.Now.Ticks
                result.Parameters = result.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = Data.CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                    }
                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    'Only retain MaxRows
                    If dt.Rows.Count > result.MaxRows Then
                        ' With 250 rows and MaxRows 200, the first 200 rows are kept. A MaxRows of
                        ' zero or less keeps only the column schema, and a MaxRows of Nothing
                        ' makes the comparison Nothing, so nothing is cut.
                        result.IsMaxRows = True
                        dt = If(result.MaxRows.Value <= 0, dt.Clone(), dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable)
                    End If
                    result.MasterData = dt
                    ' Only a successful fill is cached; after a failure the next call queries
                    ' again.
                    CacheItemList.Add(result)
                    result.Finalise(webUserName, start)
                Catch eX As SqlException
                    result.Finalise(webUserName, start, , , eX)
                Catch ex As Exception
                    result.Finalise(webUserName, start, , ex)
                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' Failed results return here and skip the max-rows callback.
                If Not result.Success Then Return result
            End If
            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
            Return result
        Finally
            ' Also runs on cache hits, where no hourglass was shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
