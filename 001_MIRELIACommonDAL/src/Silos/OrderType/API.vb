' Serves order type rows through a BlockingCollection cache matched on the IsNonMachine and
' OrderTypeID filters, and calls usp_GetOrderType only when no unexpired entry fits the request.
' Get drops expired entries and picks a fitting entry by the rules in its loop. Otherwise it fills
' a new entry with timeout, expiry and row limits read from APSV.DataLayer and adds it to the
' list. Every successful result, cached or new, is passed through ApplyLinq with the request's
' filter values before it is returned, and the APSV hour-glass and truncated-result delegates are
' called around the work.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Helpers.APSV

Namespace Silos.OrderType
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has this ID; no match or duplicate IDs give False.
            Dim items As Integer = CacheItemList.Where(Function(item) item.CacheItemID = id).Count
            Return items = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        CacheItemList = New BlockingCollection(Of CacheItem)
        CacheName = "OrderType"

        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional IsNonMachine As Boolean = False, Optional OrderTypeID As Integer? = Nothing) As CacheItem

        ' Built with the request's filter values; its MasterData stays Nothing unless the loop
        ' below swaps in a cached entry, and that Nothing marks a miss.
        Dim CacheItem = New CacheItem(IsNonMachine, OrderTypeID) With {.ProcName = "usp_GetOrderType",
                                                                       .RootName = "OrderType",
                                                                       .RootDisplayName = "OrderType"
                                                                       }

        Dim webUserName As String = Nothing

        ' set current last activity 
        LastActivityDateTime = DateTime.Now()

        Try

            ' EXPIRE ITEMS FROM CACHE WHERE APPLICABLE

            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                ' Rotates the queue once: the count is read at the start, and each entry is taken
                ' from the front and re-added only while unexpired. On an empty list, AndAlso
                ' stops before item is read.
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            '' GET CACHED ITEM

            For Each item As CacheItem In CacheItemList _
                                              .OrderByDescending(Function(x) x.ExpiryDateTime)

                ' A truncated entry holds only part of the rows, so it is reused only when both
                ' filter values pass GeneralHelpers.ExactMatch against the request.
                If item.IsMaxRows Then

                    If GeneralHelpers.ExactMatch(item.IsNonMachine, IsNonMachine) AndAlso
                       GeneralHelpers.ExactMatch(item.OrderTypeID, OrderTypeID) Then
                        CacheItem = item
                        Exit For
                    End If

                Else


                    ' For a complete entry, an IsNonMachine of True must equal the request's
                    ' value, while False serves either request; an entry with no OrderTypeID
                    ' serves any OrderTypeID. Example: a cached (False, Nothing) entry is reused
                    ' for a request of (True, 5), whereas a cached (True, 5) entry is skipped for
                    ' (False, 5).
                    If item.IsNonMachine Then If item.IsNonMachine <> IsNonMachine Then Continue For
                    If item.OrderTypeID IsNot Nothing Then If Not GeneralHelpers.ExactMatch(item.OrderTypeID, OrderTypeID) Then Continue For

                    CacheItem = item
                    Exit For

                End If

            Next

            If CacheItem.MasterData Is Nothing Then

                ' ADD NEW ITEM TO CACHE

                CacheItem.CacheItemID = System.DateTime.Now.Ticks
                ' Key 2178 is passed to all three settings lookups.
                CacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2178)
                CacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2178)
                CacheItem.MaxRows = APSV.DataLayer.GetMaxRows(2178)

                Dim clsConnection As New Connection
                Dim command As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim table As New DataTable
                Dim queryStart As Long = DateTime.Now.Ticks

                'Handle parameters and correlations
                CacheItem.Parameters = CacheItem.SQLParameters

                Try

                    ' show hour glass
                    APSV.ShowDALHourGlass?.Invoke()

                    If Not clsConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(clsConnection.ConnectionError)
                    End If

                    command = New SqlCommand With
                        {
                            .Connection = clsConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = CacheItem.QueryTimeout,
                            .CommandText = CacheItem.ProcName
                        }

                    command.Parameters.AddRange(CacheItem.SQLParameters.ToArray)
                    adapter.SelectCommand = command

                    table.BeginLoadData()
                    adapter.Fill(table)
                    table.EndLoadData()

                    Dim recordCount = table.Rows.Count

                    ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept and
                    ' the entry is flagged, so later requests reuse it only on an exact filter
                    ' match.
                    If recordCount > CacheItem.MaxRows Then
                        CacheItem.IsMaxRows = True
                        table = If(CacheItem.MaxRows <= 0, table.Clone(), table.AsEnumerable.Take(CacheItem.MaxRows).CopyToDataTable)
                    End If

                    CacheItem.MasterData = table
                    ' The item is added only after the fill succeeds, so a failed query caches
                    ' nothing.
                    CacheItemList.Add(CacheItem)
                    CacheItem.Finalise(webUserName, queryStart)

                Catch ex As SqlException
                    CacheItem.Finalise(webUserName, queryStart, , , ex)
                Catch ex As Exception
                    CacheItem.Finalise(webUserName, queryStart, , ex)
                Finally

                    If clsConnection IsNot Nothing Then
                        clsConnection.CloseConn()
                    End If

                    clsConnection.Dispose()
                    adapter.Dispose()

                End Try

                ' A failed item is returned without the max-rows handler or ApplyLinq.
                If Not CacheItem.Success Then
                    Return CacheItem
                End If

            End If

            'Ensure cache item gets max rows (may be different to maxRows from call)

            If CacheItem.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(CacheItem)
            End If

            ' Cached and new entries alike go through ApplyLinq with the request's filter values,
            ' and its result is what the caller receives.
            Return CacheItem.ApplyLinq(IsNonMachine, OrderTypeID)

        Finally

            ' hide hour glass
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function
End Class
End Namespace
