' Serves the rows of a stored procedure through a per-instance cache keyed by an optional
' DBUserID. API.Get first drops expired entries from the shared blocking collection, then reuses
' the matching entry with the latest expiry. On a miss it reads the timeout, expiry and row-cap
' settings, runs the procedure, trims the rows to the cap, stores the item and passes the timing
' and any caught exception to Finalise. CacheExists looks entries up by the tick-based CacheItemID
' that each load assigns.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUser_ForcedLogOut

    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_ForcedLogOut"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Returns True only when exactly one entry has this id, so two loads stamped with
                ' the same tick would make it report False.
                Dim q = CacheItemList.Where(Function(ByVal item As CacheItem) item.CacheItemID = id)
                Return q.Count = 1
            End Get
        End Property

        Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional DBUserID? As Integer = Nothing) As CacheItem
            Dim newCacheItem As New CacheItem(DBUserID) With {
                        .ProcName = "usp_Permissions_GetDBUser_ForcedLogOut",
                        .RootName = "DBUser_ForcedLogOut",
                        .RootDisplayName = "DBUser_ForcedLogOut"
                    }

            Dim webUserName As String = Nothing

            Try

                ' The loop bound is read once, so each entry present at the start is taken once
                ' and put back only while it is unexpired; an expired entry is dropped by not
                ' being re-added, and a failed TryTake short-circuits the AndAlso.
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Entries are searched newest expiry first, so the latest load for a DBUserID
                ' wins; both branches accept only an entry that ExactMatch pairs with the
                ' requested ID.
                For Each cacheItemFromList In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cacheItemFromList.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cacheItemFromList.DBUserID, DBUserID) Then
                            newCacheItem = cacheItemFromList
                            Exit For
                        End If
                    Else
                        If Not GeneralHelpers.ExactMatch(cacheItemFromList.DBUserID, DBUserID) Then
                            Continue For
                        End If
                        newCacheItem = cacheItemFromList
                        Exit For
                    End If
                Next

                ' MasterData is still Nothing only when no cached entry was taken, because the
                ' code sets MasterData on an item before adding it to the list.
                If newCacheItem.MasterData Is Nothing Then

                    ' The tick count doubles as the id that CacheExists searches for.
                    newCacheItem.CacheItemID = Date.Now.Ticks
                    newCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(18194)
                    newCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(18194)
                    newCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(18194)

                    Dim conn As New Framework.Connection
                    Dim sqlCmd As SqlCommand
                    Dim sqlDatAdapter As New SqlDataAdapter
                    Dim dataTable As New DataTable
                    Dim stopwatchStart As Long = Date.Now.Ticks

                    ' Each SQLParameters read builds new SqlParameter objects, so this list and
                    ' the command's parameters below never share an object.
                    newCacheItem.Parameters = newCacheItem.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        If Not conn.OpenConn(
                                            _appDbCredentials.Server,
                                            _appDbCredentials.Database,
                                            _appDbCredentials.UserName,
                                            _appDbCredentials.Password
                                            ) Then

                            ' A failed open becomes a general Exception, so it reaches Finalise
                            ' through the non-SQL exception argument below.
                            Throw New Exception(conn.ConnectionError)

                        End If

                        sqlCmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = newCacheItem.QueryTimeout,
                            .CommandText = newCacheItem.ProcName
                        }
                        sqlCmd.Parameters.AddRange(newCacheItem.SQLParameters.ToArray)

                        sqlDatAdapter.SelectCommand = sqlCmd
                        dataTable.BeginLoadData()
                        sqlDatAdapter.Fill(dataTable)
                        dataTable.EndLoadData()

                        ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and the first
                        ' 500 rows are kept. With MaxRows 0, an empty table with the same columns
                        ' is kept.
                        If dataTable.Rows.Count > newCacheItem.MaxRows Then
                            newCacheItem.IsMaxRows = True
                            dataTable = If(newCacheItem.MaxRows <= 0, dataTable.Clone(), dataTable.AsEnumerable().Take(newCacheItem.MaxRows).CopyToDataTable())
                        End If

                        newCacheItem.MasterData = dataTable
                        ' Only a load that gets this far is cached; a failed query leaves the list
                        ' unchanged.
                        CacheItemList.Add(newCacheItem)

                        ' Finalise takes a SqlException and any other exception in separate
                        ' argument positions, and the success path passes neither.
                        newCacheItem.Finalise(webUserName, stopwatchStart, Nothing, Nothing, Nothing, False)
                    Catch ex As SqlException
                        newCacheItem.Finalise(webUserName, stopwatchStart, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        newCacheItem.Finalise(webUserName, stopwatchStart, Nothing, ex, Nothing, False)
                    Finally
                        ' Runs on success and on failure, so the connection and adapter are
                        ' released even when Fill throws.
                        conn?.CloseConn()
                        conn.Dispose()
                        sqlDatAdapter.Dispose()
                    End Try

                    ' A failed load returns before the row-cap handler runs.
                    If Not newCacheItem.Success Then
                        Return newCacheItem
                    End If

                End If

                ' IsMaxRows stays on a cached item, so this handler also fires on later cache hits
                ' for a truncated result.
                If newCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(newCacheItem)

                Return newCacheItem

            Finally
                ' Runs on every exit, including cache hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    Public Class CacheExpiry

    End Class

    ''' <summary>
    ''' Cache entry for one DBUserID; the nullable ID is the only procedure parameter and also the
    ''' key that Get matches on.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem

        Public Sub New()

        End Sub

        Public Sub New(
            DBUserID? As Integer
        )
            Me.DBUserID = DBUserID
        End Sub

        Public Property DBUserID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get

                Dim params As New List(Of SqlParameter)

                params.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

                Return params
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

    End Class

End Namespace
