' Serves sales order line lists filtered by up to three optional IDs and caches fetched tables in
' memory for each API instance. Get drops expired entries and looks for a cached entry whose
' stored filters cover the request. Otherwise it runs the stored procedure, trims the rows to the
' configured cap and caches the result. Each successful return passes through ApplyLinq, so
' callers get a new item narrowed to their IDs while the cached entry keeps its own table.
Option Strict On
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.SalesOrderLine_List
Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Entries stay here until a later Get finds them expired; a BlockingCollection wraps a
    ''' concurrent queue by default, and the purge loop depends on that first-in, first-out order.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_List"

    ''' <summary>
    ''' True only when exactly one entry has this id; ids are query-time tick counts, so two entries
    ''' stamped in the same tick give False.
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

    Public Function [Get](Optional MachineID As Integer? = Nothing, Optional OrderTypeID As Integer? = Nothing, Optional SalesOrderID As Integer? = Nothing) As CacheItem
        Dim result As CacheItem = New CacheItem(MachineID, OrderTypeID, SalesOrderID)
        result.ProcName = "usp_GetSalesOrderLine_List"
        result.RootName = "SalesOrderLine_List"
        result.RootDisplayName = "SalesOrderLine_List"
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = Date.Now
        Try
            ' The bound is read once, so each starting entry is taken from the front once and
            ' re-added at the end only while unexpired.
            For i As Integer = 1 To CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
            Next
            ' Latest expiry first, so the most recently loaded qualifying entry wins.
            For Each cached As CacheItem In (From item As CacheItem In CacheItemList
                                                    Order By item.ExpiryDateTime Descending)
                ' A truncated entry may lack rows that a wider request needs, so it is reused only
                ' when all three filters match exactly.
                If cached.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cached.MachineID, MachineID) AndAlso GeneralHelpers.ExactMatch(cached.OrderTypeID, OrderTypeID) AndAlso GeneralHelpers.ExactMatch(cached.SalesOrderID, SalesOrderID) Then
                        result = cached
                        Exit For
                    End If
                Else
                    ' An untruncated entry with a null filter holds rows for every value of that
                    ' ID, so it is reused and ApplyLinq narrows it afterwards. For example, an
                    ' entry cached for MachineID 5 with the other two IDs null serves Get(5, 2,
                    ' Nothing), and ApplyLinq keeps its rows with OrderTypeID 2.
                    If cached.MachineID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cached.MachineID, MachineID) Then
                        Continue For
                    End If
                    If cached.OrderTypeID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cached.OrderTypeID, OrderTypeID) Then
                        Continue For
                    End If
                    If cached.SalesOrderID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cached.SalesOrderID, SalesOrderID) Then
                        Continue For
                    End If

                    result = cached
                    Exit For
                End If
            Next
            ' A reused entry already has MasterData, so this branch runs only when nothing was
            ' picked.
            If result.MasterData Is Nothing Then
                ' The tick count becomes the id that CacheExists looks up.
                result.CacheItemID = Date.Now.Ticks
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15140)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15140)
                result.MaxRows = APSV.DataLayer.GetMaxRows(15140)
                Dim sqlConnection As New DAL.Framework.Connection()
                Dim sqlCmd As SqlClient.SqlCommand
                Dim sqlDa = New SqlClient.SqlDataAdapter()
                Dim dTbl As New DataTable()
                Dim execStartTicks As Long = Date.Now.Ticks
                ' The parameters are recorded before the query runs, so they are present on
                ' failure too.
                result.Parameters = result.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not sqlConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' Raised so a failed open goes through the general Exception handler
                        ' below.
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
                    ' MaxRows is nullable; with no value the test yields Nothing and no cap
                    ' applies. For example, MaxRows 200 with 350 rows keeps 200 and sets
                    ' IsMaxRows. MaxRows 0 keeps only the schema, because CopyToDataTable throws
                    ' on an empty sequence.
                    If rowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dTbl = If(result.MaxRows.Value <= 0, dTbl.Clone(), dTbl.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable())
                    End If
                    result.MasterData = dTbl
                    ' Reached only when the fill and trim raised nothing.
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
                ' A failed load is returned unfiltered and skips the max-rows handler.
                If Not result.Success Then
                    Return result
                End If
            End If
            ' Raised for reused truncated entries as well as fresh ones.
            If result.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(result)
            End If
            ' Returns the new item that ApplyLinq builds, never the cached entry itself.
            Return result.ApplyLinq(MachineID, OrderTypeID, SalesOrderID)
        Finally
            ' Runs on every exit, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

End Namespace
