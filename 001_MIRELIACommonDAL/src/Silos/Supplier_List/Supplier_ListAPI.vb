' Serves Supplier_List lookups from an in-memory cache and runs usp_GetSupplier_List only when no
' cached item fits. Each Get first drops expired items, then looks for the newest suitable cached
' item. If none fits, it fills a new item from the database, caps the rows at MaxRows and caches
' the item. Either way the result goes through CacheItem.ApplyLinq, so callers get a filtered copy
' while the cache keeps the wider table. APSV hooks record activity, show the hourglass and report
' capped results.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports System.Data

Namespace Silos.Supplier_List
Public Class API
    Dim _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' All calls on this instance share this list, and BlockingCollection lets TryTake and Add run
    ''' from several threads.
    ''' </summary>
    Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem) = New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Supplier_List"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this id. Ids are set from
            ' DateTime.Now.Ticks when an item is filled.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' IsPelvavel defaults to False, which ApplyLinq treats as no flag filter. A Nothing
    ''' MainRegionID means no region filter.
    ''' </summary>
    Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal MainRegionID As Integer? = Nothing, Optional ByVal IsPelvavel As Boolean = Nothing) As CacheItem
        Dim result As New CacheItem(DBSearchText, MainRegionID, IsPelvavel)
        result.ProcName = "usp_GetSupplier_List"
        result.RootName = "Supplier_List"
        result.RootDisplayName = "Supplier_List"
        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try
            'Clear expired items first
            For i As Integer = 1 To CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
            Next

            ' Orders by latest expiry first, so the most recently filled match wins.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A capped item lacks the rows beyond MaxRows, so it can serve only a request
                ' whose three inputs match exactly.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                    GeneralHelpers.ExactMatch(item.MainRegionID, MainRegionID) AndAlso
                    GeneralHelpers.ExactMatch(item.IsPelvavel, IsPelvavel) Then
                        result = item
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    ' An uncapped item with no region, or with a False flag, holds more rows than
                    ' any narrower request needs, and ApplyLinq cuts them down. Example: an item
                    ' cached with MainRegionID Nothing serves a request for region 2.
                    If item.DBSearchText <> DBSearchText Then Continue For
                    If item.MainRegionID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.MainRegionID, MainRegionID) Then Continue For
                    If item.IsPelvavel AndAlso Not item.IsPelvavel = IsPelvavel Then Continue For
                    result = item
                    Exit For
                End If
            Next

            ' Still Nothing means no cached item matched, because result is then the new item
            ' created at the start of Get.
            If result.MasterData Is Nothing Then
                result.CacheItemID = DateTime.Now.Ticks
                ' All three settings are read with the same key, 15141.
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15141)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15141)
                result.MaxRows = APSV.DataLayer.GetMaxRows(15141)

                Dim conn = New DAL.Framework.Connection
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim cmdTime As Long = DateTime.Now.Ticks

                ' Keeps its own list, because each read of SQLParameters builds a new one.
                result.Parameters = result.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    Dim cmd As New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                   }

                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim itemCount = dt.Rows.Count

                    ' Example: MaxRows 500 with 620 rows returned keeps the first 500 rows and
                    ' sets IsMaxRows. With MaxRows 0, an empty table with the same columns is kept.
                    If itemCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = If(result.MaxRows <= 0, dt.Clone(), dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable)
                    End If

                    ' The item is cached only after a successful fill; an exception in the fill
                    ' skips the Add.
                    result.MasterData = dt
                    CacheItemList.Add(result)

                    result.Finalise(webUserName, cmdTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SQL errors and other errors go to different arguments of Finalise.
                    result.Finalise(webUserName, cmdTime, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    result.Finalise(webUserName, cmdTime, Nothing, ex, Nothing, False)

                Finally
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed fill returns the item as it is, without ApplyLinq.
                If result.Success = False Then Return result
            End If

            ' Also runs for capped items taken from the cache, so the handler sees every truncated
            ' result.
            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

            ' Returns a filtered copy for the requested region and flag, so a wider cached match
            ' comes back narrowed.
            Return result.ApplyLinq(MainRegionID, IsPelvavel)
        Finally
            ' Hides the hourglass on every exit, including the early return and the path that made
            ' no database call.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

Public Class CacheExpiry

End Class
End Namespace
