' Serves client searches from an in-memory cache and runs the stored procedure only when no cached
' entry can answer. Get drops expired entries, then scans the rest newest expiry first for one
' whose search text and ClientID fit the request. On a miss it fills a new entry from the
' database, truncates it to the configured row limit and adds it to the shared CacheItemList. A
' successful result is returned through the entry's ApplyLinq for the requested ClientID.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.Client_Search
Public Class API

    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' Returns True only when exactly one cached entry has this ID; no match and a
            ' duplicate ID both give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "Client_Search"
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional DBSearchText As String = Nothing, Optional ByVal ClientID As Integer? = Nothing) As CacheItem
    
        Dim cacheItem As New CacheItem(DBSearchText, ClientID)

        cacheItem.ProcName = "usp_GetClient_Search"
        cacheItem.RootName = "Client_Search"
        cacheItem.RootDisplayName = "Client_Search"
        
        APSV.LastActivityDateTime = DateTime.Now
    
    Try
        ' Count is read once, so each starting entry is taken once and added back only if it is
        ' still unexpired.
        For i As Integer = 1 To CacheItemList.Count
            Dim taken As CacheItem = Nothing
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        For Each item2 As CacheItem In (From item As CacheItem In CacheItemList Order By item.ExpiryDateTime Descending)
            ' A truncated entry is reused only when search text and ClientID match exactly, since
            ' rows beyond MaxRows are missing.
            If item2.IsMaxRows Then
                If GeneralHelpers.ExactMatch(item2.DBSearchText, DBSearchText) AndAlso
                        GeneralHelpers.ExactMatch(item2.ClientID, ClientID) Then
                    cacheItem = item2
                    Exit For
                End If
            Else
                ' A complete entry cached with ClientID Nothing can serve a request for any
                ' ClientID; for example, cached Nothing with a request for 7 is reused, while
                ' cached 7 with a request for 8 is not.
                If item2.DBSearchText = DBSearchText AndAlso
                        (
                            Not item2.ClientID.HasValue OrElse
                            GeneralHelpers.ExactMatch(item2.ClientID, ClientID)
                        ) Then
                    cacheItem = item2
                    Exit For
                End If
            End If
        Next
        
        ' MasterData is still Nothing only when no cached entry was chosen.
        If cacheItem.MasterData Is Nothing Then
            cacheItem.CacheItemID = DateTime.Now.Ticks
            ' Timeout, expiry and row limit come from the data layer, all looked up with the same
            ' key for this silo.
            cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(10451)
            cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(10451)
            cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(10451)
            Dim conn As New Connection, cmd As SqlCommand, da As New SqlDataAdapter, dt As New DataTable, ticks As Long = DateTime.Now.Ticks
            cacheItem.Parameters = cacheItem.SQLParameters
            Try
                APSV.ShowDALHourGlass?.Invoke()
                ' A failed open becomes an exception, so Finalise records it below.
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                Else
                    cmd = New SqlCommand
                    With cmd
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        .CommandTimeout = cacheItem.QueryTimeout
                        .CommandText = cacheItem.ProcName
                        .Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    End With
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()
                    Dim rowcount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 50 and 80 rows, the first 50 rows are kept and
                    ' IsMaxRows is set; with MaxRows 0 or less, only the schema remains.
                    If rowcount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dt = If(CInt(cacheItem.MaxRows) <= 0, dt.Clone(), dt.AsEnumerable.Take(CInt(cacheItem.MaxRows)).CopyToDataTable)
                    End If
                    cacheItem.MasterData = dt
                    ' Only a successfully filled entry is cached.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(Nothing, ticks)
                End If
            Catch ex2 As SqlException
                ' SQL errors and other errors go to different Finalise arguments.
                cacheItem.Finalise(Nothing, ticks, , , ex2)
            Catch ex1 As Exception
                cacheItem.Finalise(Nothing, ticks, , ex1)
            Finally
                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
                da.Dispose()
            End Try
            ' A failed entry is returned directly, without being cached, the max-rows callback or
            ' ApplyLinq.
            If Not cacheItem.Success Then
                Return cacheItem
            End If

        End If

        ' This also runs for cache hits, so any truncated data served triggers the callback.
        If cacheItem.IsMaxRows Then
            APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If
        
        Return cacheItem.ApplyLinq(ClientID)
    
    Finally
        ' Runs on every path, including cache hits where the hourglass was never shown.
        APSV.HideDALHourGlass?.Invoke()
    End Try
    
    End Function

End Class
End Namespace
