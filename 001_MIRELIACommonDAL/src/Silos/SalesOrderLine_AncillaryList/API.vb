' Serves the results of the SalesOrderLine_AncillaryList stored procedure through an in-process
' cache held by each API instance. Each Get call first drops expired entries. It then looks for a
' cached item whose fill arguments can answer the request. On a miss it runs the procedure once,
' trims oversized results, stores the item and logs the outcome through Finalise. A successful
' call ends in ApplyLinq, which narrows the data by client, machine and machine range and returns
' a new item built from the cached one.
Option Explicit On
Option Strict On

Imports MIRELIA.Common.DAL.Framework
Imports System.Collections.Concurrent

Namespace Silos.SalesOrderLine_AncillaryList
Public Class API
    ''' <summary>
    ''' Credentials given at construction and used to open the connection for every fill; being
    ''' ReadOnly, they cannot change after construction.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Store of filled items for this instance; BlockingCollection lets concurrent Get calls take
    ''' and add items without extra locking, and items leave it only through the expiry sweep at the
    ''' start of Get.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "SalesOrderLine_AncillaryList"

    ''' <summary>
    ''' Indexed by cache ID; True only when exactly one stored item carries that ID, so no match and
    ''' several matches both give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The arguments serve both as stored procedure parameters and as lookup keys, and ClientID,
    ''' MachineID and MachineRangeID are reapplied afterwards as row filters.
    ''' </summary>
    Public Function [Get](
        Optional ByVal DBSearchText As String = Nothing,
        Optional ByVal FromDate As Date? = Nothing,
        Optional ByVal ToDate As Date? = Nothing,
        Optional ByVal ClientID As Integer? = Nothing,
        Optional ByVal MachineID As Integer? = Nothing,
        Optional ByVal MachineRangeID As Integer? = Nothing
    ) As CacheItem

        '### create a new cache instance based on the arguments passed to this function
        Dim cacheItem As New CacheItem(DBSearchText,FromDate,ToDate,ClientID,MachineID,MachineRangeID)
        cacheItem.ProcName = "usp_GetSalesOrderLine_AncillaryList"
        cacheItem.RootName = "SalesOrderLine_AncillaryList"
        cacheItem.RootDisplayName = "SalesOrderLine_AncillaryList"

        Dim webUserName As String = Nothing
        ' Stamped on every call, hit or miss, before any cache work.
        Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

        Try
            '### clear-out all expired cache items on this cache thread
            For i As Integer = 1 To CacheItemList.Count
                Dim cache As CacheItem = Nothing
                ' The loop makes as many takes as there were items at its start, and a taken item
                ' is added back only if its ExpiryDateTime is later than now, so an item expiring
                ' at this instant is dropped.
                If CacheItemList.TryTake(cache) AndAlso cache.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(cache)
            Next

            '### attempt to find this cache item and if found use it for the rest of this procedure
            For Each c As CacheItem In From item In CacheItemList Order By item.ExpiryDateTime Descending
                ' Items are visited latest expiry first, so the most recently filled match wins; a
                ' truncated item holds only part of the rows, so it can serve only a request whose
                ' every argument matches exactly.
                If c.IsMaxRows Then
                    If Common.Helpers.GeneralHelpers.ExactMatch(c.DBSearchText, DBSearchText) _
                    AndAlso Common.Helpers.GeneralHelpers.ExactMatch(c.FromDate, FromDate) _
                    AndAlso Common.Helpers.GeneralHelpers.ExactMatch(c.ToDate, ToDate) _
                    AndAlso Common.Helpers.GeneralHelpers.ExactMatch(c.ClientID, ClientID) _
                    AndAlso Common.Helpers.GeneralHelpers.ExactMatch(c.MachineID, MachineID) _
                    AndAlso Common.Helpers.GeneralHelpers.ExactMatch(c.MachineRangeID, MachineRangeID) _
                    Then
                        cacheItem = c
                        Exit For
                    End If
                Else
                    ' A complete item is reused when text and dates match and each ID it was
                    ' filled with is Nothing or equal to the requested one, because ApplyLinq can
                    ' narrow an unfiltered column later. For example, an item filled with ClientID
                    ' Nothing answers a request for ClientID 7. VB string = treats Nothing and an
                    ' empty string as equal.
                    If c.DBSearchText = DBSearchText Then
                        If Common.Helpers.GeneralHelpers.ExactMatch(c.FromDate, FromDate) Then
                            If Common.Helpers.GeneralHelpers.ExactMatch(c.ToDate, ToDate) Then
                                If If(c.ClientID Is Nothing, True, Common.Helpers.GeneralHelpers.ExactMatch(c.ClientID, ClientID)) Then
                                    If If(c.MachineID Is Nothing, True, Common.Helpers.GeneralHelpers.ExactMatch(c.MachineID, MachineID)) Then
                                        If If(c.MachineRangeID Is Nothing, True, Common.Helpers.GeneralHelpers.ExactMatch(c.MachineRangeID, MachineRangeID)) Then
                                            cacheItem = c
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            '### fill cache if said cache was not supplied by another thread lock-in
            If cacheItem.MasterData Is Nothing Then

                ' Only a miss reaches here, and it receives a new ID taken from the current tick
                ' count.
                cacheItem.CacheItemID = Date.Now.Ticks
                ' The same numeric key is passed to all three settings lookups.
                cacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(15861)
                cacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(15861)
                cacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(15861)

                Dim conn As New Framework.Connection
                Dim sqlCmd As SqlClient.SqlCommand
                Dim sqlAdp As New SqlClient.SqlDataAdapter()
                Dim sqlDT As New DataTable
                Dim recentDate = DateTime.Now.Ticks
                ' SQLParameters builds a fresh list on each read, so the command below receives
                ' parameter objects separate from those kept in Parameters; an SqlParameter may
                ' belong to only one command's collection.
                cacheItem.Parameters = cacheItem.SQLParameters

                Try
                    '### fill memory with the entire Oracle/Sql dataset
                    Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception carrying the connection's error text, so
                    ' the general catch below logs it.
                    If Not conn.OpenConn(_appDbCredentials.Server,_appDbCredentials.Database,_appDbCredentials.UserName,_appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    sqlCmd = New SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }
                    sqlCmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    sqlAdp.SelectCommand = sqlCmd
                    ' Suspends notifications, index maintenance and constraints while Fill loads
                    ' rows, then restores them.
                    sqlDT.BeginLoadData()
                    sqlAdp.Fill(sqlDT)
                    sqlDT.EndLoadData()

                    '### IsMaxRows ?
                    Dim currentRows = sqlDT.Rows.Count
                    ' MaxRows is nullable: when it is Nothing the comparison yields Nothing and no
                    ' truncation happens. For example, MaxRows 500 with 620 rows sets IsMaxRows
                    ' and keeps the first 500.
                    If currentRows > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        ' A MaxRows of 0 or less keeps an empty table with the same columns.
                        sqlDT = If(cacheItem.MaxRows.Value <= 0, sqlDT.Clone(), sqlDT.AsEnumerable.Take(cacheItem.MaxRows.Value).CopyToDataTable)
                    End If
                    cacheItem.MasterData = sqlDT

                    '### save this cache into a collection for reuse
                    CacheItemList.Add(cacheItem)

                    '### log success
                    cacheItem.Finalise(webUserName,recentDate,Nothing,Nothing,Nothing,False)

                Catch sEx As SqlClient.SqlException
                    '### log SqlException
                    cacheItem.Finalise(webUserName,recentDate,Nothing,Nothing,sEx,False)

                Catch ex As Exception
                    '### log exception
                    cacheItem.Finalise(webUserName,recentDate,Nothing,ex,Nothing,False)

                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    sqlAdp.Dispose()
                End Try

                ' A failed fill is returned as it stands, skipping the max-rows handler and
                ' ApplyLinq.
                If cacheItem.Success = False Then Return cacheItem
            End If
            If cacheItem.IsMaxRows Then
                ' Runs for both freshly filled and reused truncated items.
                Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            End If
            ' Builds the caller's item from the cached or new one, filtered on the requested IDs.
            Return cacheItem.ApplyLinq(ClientID,MachineID,MachineRangeID)
        Finally
            ' Runs on every exit, including cache hits and the early return after a failed fill.
            Common.Helpers.APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
