' Loads the hour-of-day lookup table from the usp_System_GetHourOfDay stored procedure and keeps
' it in an in-memory cache held by each API instance. Each Get call first removes expired entries
' from CacheItemList, then returns the entry with the latest expiry if one exists. If there is
' none, it opens a connection with the credentials passed to the constructor, fills a DataTable,
' trims it to MaxRows and adds the new item to the list. Load failures are recorded on the
' returned item through Finalise rather than thrown, and the hide-hourglass callback runs on every
' exit.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace Silos.HourOfDay

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Every Get call on this instance shares this list, and BlockingCollection lets concurrent
    ''' callers take and add items without extra locking.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "HourOfDay"

    ''' <summary>
    ''' True only when exactly one cached item carries the given id; ids come from
    ''' DateTime.Now.Ticks at load time.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    Function [Get]() As CacheItem
        Dim cacheItem As CacheItem = New CacheItem()
        cacheItem.ProcName = "usp_System_GetHourOfDay"
        cacheItem.RootName = "HourOfDay"
        cacheItem.RootDisplayName = "HourOfDay"
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' Count is read once, so each item present at the start is taken once and put back
            ' only if it has not expired. With the default queue backing, re-added items go to the
            ' back and are not revisited. A failed TryTake just skips that pass.
            For i As Integer = 1 To CacheItemList.Count
                Dim result As CacheItem = Nothing
                If CacheItemList.TryTake(result) AndAlso result.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(result)
            Next

            ' Only the first item in descending ExpiryDateTime order is used, so the entry that
            ' expires last wins.
            For Each item In (From item2 In CacheItemList Order By item2.ExpiryDateTime Descending)
                cacheItem = item
                Exit For
            Next

            ' This branch runs when no cached item replaced the fresh one, or when the chosen item
            ' holds no data.
            If cacheItem.MasterData Is Nothing Then
                'Set cache load parameters
                cacheItem.CacheItemID = DateTime.Now.Ticks
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(3549)
                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(3549)
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(3549)
                Dim connection As New Connection()
                Dim sqlCMD1 As SqlCommand
                Dim sqlDA As SqlDataAdapter = New SqlDataAdapter()
                Dim data As DataTable = New DataTable()
                Dim start_p As Long = DateTime.Now.Ticks
                cacheItem.Parameters = cacheItem.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    If Not connection.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
                    sqlCMD1 = New SqlCommand With {
                    .Connection = connection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = cacheItem.QueryTimeout,
                    .CommandText = cacheItem.ProcName
                }
                    sqlCMD1.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
                    sqlDA.SelectCommand = sqlCMD1
                    'Load the master cache ------------------------------------------------
                    data.BeginLoadData()
                    sqlDA.Fill(data)
                    data.EndLoadData()
                    ' Example: with MaxRows 100 and 150 rows returned, IsMaxRows is set and the
                    ' first 100 rows are kept. If MaxRows has no value, the comparison yields
                    ' Nothing, which If treats as False, so nothing is trimmed.
                    Dim rowcount As Integer = data.Rows.Count
                    'Add meta data to cacheitem
                    If rowcount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        ' With MaxRows 0, an empty table with the same columns is kept.
                        data = If(cacheItem.MaxRows.Value <= 0, data.Clone(), (From datarow As DataRow In data Take cacheItem.MaxRows.Value).CopyToDataTable())
                    End If
                    'Load the master data
                    cacheItem.MasterData = data
                    'Add the masterdataset to the cacheitemlist
                    CacheItemList.Add(cacheItem)
                    ' The item is already in the list before Finalise runs; if an exception is
                    ' thrown before the Add, the item is never cached and the next Get loads
                    ' again.
                    cacheItem.Finalise(webUserName, start_p)
                Catch sqlex As SqlException
                    cacheItem.Finalise(webUserName, start_p, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    cacheItem.Finalise(webUserName, start_p, Nothing, ex)
                Finally
                    connection?.CloseConn()
                    connection.Dispose()
                    sqlDA.Dispose()
                End Try
                ' A failed load returns at once, so the max-rows handler is skipped.
                If cacheItem.Success = False Then Return cacheItem
            End If
            ' This runs for cached and fresh items alike, so the handler fires on every Get that
            ' returns a truncated table.
            If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            'Give it back to the caller
            Return cacheItem
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class

End Namespace
