' Reads, saves and deletes delivery option rows through three stored procedures, and keeps read
' results in an in-memory list of cache items. Get first drops expired cache entries. It then
' reuses the newest suitable entry, or, when none fits, queries the database, trims the rows to
' the configured maximum and adds the new entry to the list. Save and Delete each open their own
' connection, run their procedure and report through Finalise on a ProcResult, then call
' CacheExpiry so this list and the related lists reached through APSV.DataLayer are emptied. Every
' public method stamps APSV.LastActivityDateTime and invokes the hourglass hide callback in an
' outer Finally.
Imports System.Collections.Concurrent
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DeliveryOption
Public Class API

#Region " Variables + Properties + Indexers "

    ''' <summary>
    ''' Connection details for every OpenConn call below; set once in the constructor.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Holds cached Get results. CacheExpiry clears the list reached through
    ''' APSV.DataLayer.DeliveryOption after each Save or Delete. BlockingCollection lets TryTake and
    ''' Add run from several threads.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "DeliveryOption"
    ''' <summary>
    ''' True only when exactly one cached item carries the given ID, so zero or two matches both
    ''' give False. IDs come from Date.Now.Ticks when an item is loaded.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

#End Region

#Region " Ctor "

    Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Get "

    ''' <summary>
    ''' Nothing for a Boolean is False, so calling Get without an argument asks for IsActive False
    ''' rather than for no filter.
    ''' </summary>
    Public Function [Get](Optional IsActive As Boolean = Nothing) As CacheItem

        ' This is the default result. It is replaced if the cache search picks an entry; otherwise
        ' it is loaded from the database while its MasterData is Nothing.
        Dim item = New CacheItem(IsActive)
        item.ProcName = "usp_GetDeliveryOption"
        item.RootName = "DeliveryOption"
        item.RootDisplayName = "DeliveryOption"

        Dim webUserName As String = Nothing
        ' Stamped on cache hits as well as on database reads.
        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' Populate item from cached masterData
            ' If there are 2 items, masterData from the latest one will be used
            For i As Integer = 1 To CacheItemList.Count
                ' The loop bound is read once, so each entry present at the start is taken from
                ' the front of the underlying queue once and re-added at the back only if
                ' unexpired. For example, an entry expiring at 10:00 is dropped on any call from
                ' 10:00 on. If another thread empties the list first, TryTake returns False and
                ' nothing is re-added.
                Dim takenItem As CacheItem = Nothing
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
            Next
            ' Newest expiry first, so when two entries fit, the later-expiring one is used.
            For Each cachedItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                ' Truncated sets lack rows beyond MaxRows, so they are reused only when
                ' GeneralHelpers.ExactMatch reports the cached IsActive flag equal to the
                ' requested one.
                If cachedItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive) Then
                        item = cachedItem
                        Exit For
                    End If
                Else
                    ' A complete set is skipped only when it was cached for True and False is
                    ' requested. A set cached for False serves either request, and ApplyLinq then
                    ' applies the requested flag.
                    If cachedItem.IsActive AndAlso cachedItem.IsActive <> IsActive Then
                        Continue For
                    End If
                    item = cachedItem
                    Exit For
                End If
            Next

            ' No cached entry was chosen, so the rows are loaded from the database.
            If item.MasterData Is Nothing Then

                ' Ticks give each load its own ID, which the CacheExists indexer matches on.
                item.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit are all fetched with the key 2314; Save
                ' and Delete pass their own keys.
                item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2314)
                item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2314)
                item.MaxRows = APSV.DataLayer.GetMaxRows(2314)

                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable

                Dim startTime As Long = Date.Now.Ticks

                item.Parameters = item.SQLParameters

                Try
                    ' Shown only on a cache miss, while the hide call at the end of Get runs
                    ' either way.
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes a general Exception carrying ConnectionError, handled
                    ' by the second Catch.
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                    cmd.Parameters.AddRange(item.SQLParameters.ToArray)

                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' Example: with MaxRows 500 and 620 rows returned, IsMaxRows becomes True and
                    ' the first 500 rows are kept. With MaxRows 0 or less, Clone keeps only the
                    ' column schema. If MaxRows has no value, the comparison yields Nothing and
                    ' the block is skipped.
                    If dt.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        dt = If(item.MaxRows.Value <= 0, dt.Clone(), dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable)
                    End If

                    item.MasterData = dt
                    ' Only reached after a successful fill, so failed loads never enter the cache.
                    CacheItemList.Add(item)

                    item.Finalise(webUserName, startTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors go in the fifth Finalise argument, other errors in the fourth.
                    item.Finalise(webUserName, startTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    item.Finalise(webUserName, startTime, Nothing, ex, Nothing, False)
                Finally
                    ' Closes and disposes the connection and disposes the adapter on every path.
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    da.Dispose()
                End Try

                ' After a failed load, the item is returned as it stands, with no max-rows
                ' callback and no ApplyLinq.
                If Not item.Success Then
                    Return item
                End If

            End If

            ' Also fires for truncated entries served from the cache.
            If item.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(item)
            End If

            ' Cached and fresh items both pass through ApplyLinq with the requested flag.
            Return item.ApplyLinq(IsActive)

        Finally
            ' Runs on every return path, including cache hits where the hourglass was never shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

#Region " Saves "

    ''' <summary>
    ''' Sends one delivery option to usp_SaveDeliveryOption and returns a ProcResult whose
    ''' ReturnValue holds the ID the procedure writes back.
    ''' </summary>
    Public Function Save(DeliveryOptionID As Integer?,
                         DeliveryOptionName As String,
                         DeliveryOptionShortName As String,
                         IsActive As Boolean) As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim ret As ProcResult
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' InputOutput, so the value read after execution is whatever the procedure leaves in
            ' this parameter.
            params.Add(ParameterHelper.CreateParameter("DeliveryOptionID", SqlDbType.Int, ParameterDirection.InputOutput, DeliveryOptionID))
            params.Add(ParameterHelper.CreateParameter("DeliveryOptionName", SqlDbType.VarChar, ParameterDirection.Input, DeliveryOptionName))
            params.Add(ParameterHelper.CreateParameter("DeliveryOptionShortName", SqlDbType.VarChar, ParameterDirection.Input, DeliveryOptionShortName))
            params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

            ' The result keeps the same parameter list that is later added to the command.
            ret = New ProcResult With {.ProcName = "usp_SaveDeliveryOption", .RootName = "DeliveryOption", .Parameters = params, .ProcType = Enums.ProcType.SAVE}

            APSV.ShowDALHourGlass?.Invoke()

            Dim cn As New Connection
            Dim cmd As SqlCommand
            Dim startTime As Long = Date.Now.Ticks

            Try

                If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(cn.ConnectionError)
                End If

                ' Uses timeout key 2315, which differs from the key Get uses.
                cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2315), .CommandText = ret.ProcName}

                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()

                ' Looked up by the '@'-prefixed name, so this relies on CreateParameter naming the
                ' parameter that way. A DBNull value raises an exception, handled below, and
                ' ReturnValue stays unset.
                If cmd.Parameters("@DeliveryOptionID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for DeliveryOptionID")
                Else
                    ret.ReturnValue = CType(cmd.Parameters("@DeliveryOptionID").Value, Integer?)
                End If

                ret.Finalise(webUserName, startTime, Nothing, Nothing, Nothing, False)

            Catch e As SqlException
                ret.Finalise(webUserName, startTime, Nothing, Nothing, e, False)
            Catch e As Exception
                ret.Finalise(webUserName, startTime, Nothing, e, Nothing, False)
            Finally
                ' Caches are cleared even when the save failed, before the connection is closed.
                CacheExpiry.ExpireSaveRelatedCache()
                If cn IsNot Nothing Then cn.CloseConn()
                cn.Dispose()
            End Try

            Return ret

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' Runs usp_DeleteDeliveryOption for one ID. Nothing is read back, so the outcome is only what
    ''' Finalise records.
    ''' </summary>
    Public Function Delete(DeliveryOptionID As Integer?) As ProcResult

        Dim params As New List(Of SqlParameter)
        Dim ret As ProcResult
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' Input only, unlike Save, since no ID is read back.
            params.Add(ParameterHelper.CreateParameter("DeliveryOptionID", SqlDbType.Int, ParameterDirection.Input, DeliveryOptionID))

            ret = New ProcResult With {.ProcName = "usp_DeleteDeliveryOption", .RootName = "DeliveryOption", .Parameters = params, .ProcType = Enums.ProcType.DELETE}

            APSV.ShowDALHourGlass?.Invoke()

            Dim cn As New Connection
            Dim cmd As SqlCommand
            Dim startTime As Long = Date.Now.Ticks

            Try

                If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(cn.ConnectionError)
                End If

                cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2312), .CommandText = ret.ProcName}
                cmd.Parameters.AddRange(params.ToArray)
                cmd.ExecuteNonQuery()

                ret.Finalise(webUserName, startTime, Nothing, Nothing, Nothing, False)

            Catch e As SqlException
                ret.Finalise(webUserName, startTime, Nothing, Nothing, e, False)
            Catch e As Exception
                ret.Finalise(webUserName, startTime, Nothing, e, Nothing, False)
            Finally
                ' As in Save, related caches are cleared on every path, including a failed delete.
                CacheExpiry.ExpireDeleteRelatedCache()
                If cn IsNot Nothing Then cn.CloseConn()
                cn.Dispose()
            End Try

            Return ret

        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
