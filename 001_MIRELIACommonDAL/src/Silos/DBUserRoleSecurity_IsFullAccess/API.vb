' Runs usp_Permissions_GetDBUserRoleSecurity_IsFullAccess for an optional security group and user
' role, caching each result. Get first drops expired items from CacheItemList and then looks for
' an item whose two parameters match exactly. It calls the database only when no match holds data.
' After a call, it trims the rows to MaxRows, caches the item and finalises it. The hourglass hide
' callback runs on every exit. The max-rows handler fires for cache hits as well as fresh loads.
Imports System.Linq
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUserRoleSecurity_IsFullAccess

  Public Class API

    ReadOnly _appDbCredentials As AppDBCredentials

    Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem) = New Collections.Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DBUserRoleSecurity_IsFullAccess"

    Public ReadOnly Property [CacheExists](id As Long) As Boolean
      Get
        ' True only when exactly one item carries this id; two items with the same tick value give
        ' False.
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1

      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    Public Function [Get](Optional SecurityGroupID As Integer? = Nothing, Optional UserRoleID As Integer? = Nothing) As CacheItem

      ' Starts as a blank item for these parameters; a cached match replaces it, and otherwise its
      ' empty MasterData triggers the fill below.
      Dim ci As New CacheItem(SecurityGroupID, UserRoleID)

      ci.ProcName = "usp_Permissions_GetDBUserRoleSecurity_IsFullAccess"
      ci.RootName = "DBUserRoleSecurity_IsFullAccess"
      ci.RootDisplayName = "DBUserRoleSecurity_IsFullAccess"

      Dim webUserName As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        'Cache Expiration
        Dim taken As CacheItem = Nothing
        ' Count is read once, and each taken item goes back to the end of the default queue only
        ' if it is still live. With 3 items, one of them expired, 3 takes leave 2.
        For i As Integer = 1 To CacheItemList.Count
          If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
        Next
        'Cache Match
        For Each item As CacheItem In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)

          ' Both branches accept an item only when SecurityGroupID and UserRoleID both match
          ' exactly, Nothing included.
          If item.IsMaxRows Then
            If GeneralHelpers.ExactMatch(item.SecurityGroupID, SecurityGroupID) AndAlso
               GeneralHelpers.ExactMatch(item.UserRoleID, UserRoleID) Then
              ci = item
              Exit For
            End If
          Else
            If Not GeneralHelpers.ExactMatch(item.SecurityGroupID, SecurityGroupID) Then Continue For
            If Not GeneralHelpers.ExactMatch(item.UserRoleID, UserRoleID) Then Continue For
            ci = item
            Exit For
          End If

        Next

        'DB Fill and Add
        If ci.MasterData Is Nothing Then

          ' The load time in ticks becomes the id that CacheExists checks.
          ci.CacheItemID = Date.Now.Ticks
          ' The same key is passed to all three settings lookups.
          ci.QueryTimeout = APSV.DataLayer.GetQueryTimeout(18031)
          ci.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(18031)
          ci.MaxRows = APSV.DataLayer.GetMaxRows(18031)

          Dim conn As New Connection
          Dim cmd As Data.SqlClient.SqlCommand
          Dim da As New Data.SqlClient.SqlDataAdapter
          Dim dt As New DataTable
          Dim queryStarted = Date.Now.Ticks

          ci.Parameters = ci.SQLParameters

          Try

            APSV.ShowDALHourGlass?.Invoke()
            ' A failed open becomes an exception, which the general Catch records through
            ' Finalise.
            If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
            cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = ci.QueryTimeout, .CommandText = ci.ProcName}
            cmd.Parameters.AddRange(ci.SQLParameters.ToArray)
            da.SelectCommand = cmd
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            'Max Rows---------------------------------------------------------
            If dt.Rows.Count > ci.MaxRows Then
              ci.IsMaxRows = True
              ' For example, with MaxRows 500 and 620 rows, the first 500 are kept. With MaxRows
              ' 0, an empty table with the same columns is kept.
              dt = If(ci.MaxRows.Value <= 0, dt.Clone(), dt.AsEnumerable.Take(ci.MaxRows.Value).CopyToDataTable)
            End If
            '-----------------------------------------------------------------

            ci.MasterData = dt

            ' Reached only after a successful fill, so failed queries never enter the cache and
            ' are retried on the next call.
            CacheItemList.Add(ci)

            ci.Finalise(webUserName, queryStarted, Nothing, Nothing, Nothing, False)

          Catch sx As SqlClient.SqlException
            ci.Finalise(webUserName, queryStarted, Nothing, Nothing, sx, False)
          Catch ex As Exception
            ci.Finalise(webUserName, queryStarted, Nothing, ex, Nothing, False)
          Finally
            conn?.CloseConn()
            conn.Dispose()
            da.Dispose()
          End Try

          ' A failure returns early, before the max-rows handler.
          If Not ci.Success Then Return ci

        End If

        ' Cache hits still raise this, so a truncated result is reported on every call.
        If ci.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(ci)

        Return ci

      Finally

        ' Also runs for cache hits, where the show callback was never invoked.
        APSV.HideDALHourGlass?.Invoke()

      End Try

    End Function

  End Class

End Namespace
