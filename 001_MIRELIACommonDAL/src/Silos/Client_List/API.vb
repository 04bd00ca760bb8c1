' Serves client-list queries from an in-memory cache and runs the stored procedure only when no
' cached result can answer the request. Get first drops expired entries, then looks for a reusable
' entry, newest expiry first. On a miss it fills a new entry from the database, truncates it to
' the configured row limit and adds it to the shared CacheItemList. Every successful result passes
' through ApplyLinq, so the caller gets a copy filtered to the requested region and relationship
' contact.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.Client_List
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
        CacheName = "Client_List"
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional DBSearchText As String = Nothing, Optional ByVal MainRegionID As Integer? = Nothing, Optional ByVal RelationshipContactUID As Integer? = Nothing) As CacheItem
    
        Dim cacheItem As New CacheItem(DBSearchText, MainRegionID, RelationshipContactUID)

        cacheItem.ProcName = "usp_GetClient_List"
        cacheItem.RootName = "Client_List"
        cacheItem.RootDisplayName = "Client_List"
        
        APSV.LastActivityDateTime = DateTime.Now
    
    Try
        ' Count is read once, so each entry present at the start is taken once and added back only
        ' if it has not expired. With the default queue ordering this cycles every entry once and
        ' drops only the expired ones.
        For i As Integer = 1 To CacheItemList.Count
            Dim item1 As CacheItem = Nothing
            If CacheItemList.TryTake(item1) AndAlso item1.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item1)
        Next

        For Each item2 As CacheItem In (From item As CacheItem In CacheItemList Order By item.ExpiryDateTime Descending)
            ' A truncated entry lacks the rows beyond MaxRows, so it is reused only when all three
            ' criteria match exactly; filtering it locally could miss rows.
            If item2.IsMaxRows Then
                If GeneralHelpers.ExactMatch(item2.DBSearchText, DBSearchText) AndAlso
                        GeneralHelpers.ExactMatch(item2.MainRegionID, MainRegionID) AndAlso
                        GeneralHelpers.ExactMatch(item2.RelationshipContactUID, RelationshipContactUID) Then
                    cacheItem = item2
                    Exit For
                End If
            Else
                ' A complete entry can serve a narrower request, because a cached filter of
                ' Nothing covers any requested value and ApplyLinq narrows the rows later. For
                ' example, cached MainRegionID Nothing with a request for 5 is reused, but cached
                ' 5 with a request for Nothing is not. VB string = treats Nothing and "" as equal.
                If item2.DBSearchText = DBSearchText AndAlso
                        (
                            Not item2.MainRegionID.HasValue OrElse
                            GeneralHelpers.ExactMatch(item2.MainRegionID, MainRegionID)
                        ) AndAlso
                        (
                            Not item2.RelationshipContactUID.HasValue OrElse
                            GeneralHelpers.ExactMatch(item2.RelationshipContactUID, RelationshipContactUID)
                        ) Then
                    cacheItem = item2
                    Exit For
                End If
            End If
        Next
        
        ' MasterData is still Nothing only when no cached entry was chosen.
        If cacheItem.MasterData Is Nothing Then
            ' The tick count becomes the entry ID that CacheExists looks up.
            cacheItem.CacheItemID = DateTime.Now.Ticks
            ' Timeout, expiry and row limit come from the data layer, all looked up with the same
            ' key for this silo.
            cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15137)
            cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15137)
            cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(15137)
            Dim conn As New Connection, cmd As SqlCommand, da As New SqlDataAdapter, dt As New DataTable, ticks As Long = DateTime.Now.Ticks
            cacheItem.Parameters = cacheItem.SQLParameters
            Try
                APSV.ShowDALHourGlass?.Invoke()
                ' A failed open is turned into an exception, so the catch blocks below record it
                ' through Finalise.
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
                    ' Example: with MaxRows 100 and 150 rows returned, the first 100 rows are kept
                    ' and IsMaxRows is set. With MaxRows 0 or less, Clone leaves the columns but
                    ' no rows.
                    If rowcount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dt = If(CInt(cacheItem.MaxRows) <= 0, dt.Clone(), dt.AsEnumerable.Take(CInt(cacheItem.MaxRows)).CopyToDataTable)
                    End If
                    cacheItem.MasterData = dt
                    ' The entry joins the cache only after a successful fill.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(Nothing, ticks)
                End If
            Catch ex2 As SqlException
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
            ' filtering.
            If Not cacheItem.Success Then
                Return cacheItem
            End If

        End If

        ' This also runs for cache hits, so the callback fires whenever the data served is
        ' truncated.
        If cacheItem.IsMaxRows Then
            APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If
        
        ' ApplyLinq builds a new item with its own table, so callers never hold the cached
        ' DataTable.
        Return cacheItem.ApplyLinq(MainRegionID, RelationshipContactUID)
    
    Finally
        ' Runs on every path, including cache hits where the hourglass was never shown.
        APSV.HideDALHourGlass?.Invoke()
    End Try
    
    End Function

End Class
End Namespace
