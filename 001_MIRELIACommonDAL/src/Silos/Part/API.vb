' Reads, saves and deletes Part records through stored procedures, keeping read results in an
' in-memory list of CacheItem entries. Get removes expired entries and looks for a cached match on
' PartID. Only on a miss does it open a connection, fill a DataTable, cap it at MaxRows and add it
' to the list. Save and Delete run their procedures directly and then, whether they succeeded or
' not, clear this list and related ones through CacheExpiry, so later reads go back to the
' database. Each public call stamps APSV.LastActivityDateTime and invokes the hide-hourglass
' callback on every exit. Database failures are recorded on the returned object through Finalise
' rather than thrown.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports System.Collections.Concurrent

Namespace Silos.Part

    Public Class API

        ' Private state
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Get adds an item to this list only when its query succeeded. Friend access lets other
        ''' code in the assembly reach the list.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Part"

        ''' <summary>
        ''' True only when exactly one cached entry carries the given id, so both zero matches and
        ''' duplicate ids give False. Ids are the Date.Now.Ticks values that Get assigns at fetch
        ''' time.
        ''' </summary>
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Kept for the life of the instance and used to open a new connection on every cache miss
        ''' in Get, and on every Save and Delete.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' The new item serves as the search key and, on a miss, becomes the entry that is filled
        ''' and cached. The caller receives either a cached entry or this item, with result rows in
        ''' MasterData.
        ''' </summary>
        Public Function [Get](Optional ByVal PartID As Integer? = Nothing) As CacheItem
            Dim item As New CacheItem(PartID) With {.ProcName = "usp_GetPart",
                                                    .RootName = "Part",
                                                    .RootDisplayName = "Part"}
            Dim webUserName As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try
                ' Remove expired cache entries
                ' Expired entries are dropped before the search so they can never be returned; an
                ' entry expiring exactly now counts as expired.
                For i As Integer = 1 To CacheItemList.Count
                    Dim takenItem As CacheItem = Nothing
                    ' Count is read once, so the loop makes exactly that many take attempts. A
                    ' failed TryTake simply uses up that pass.
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
                Next

                ' Search cache
                For Each cachedItem In (From entry In CacheItemList
                                        Order By entry.ExpiryDateTime Descending)

                    ' Because of the descending sort, the matching entry with the latest expiry
                    ' wins. Both branches compare PartID with ExactMatch, and the first match
                    ' replaces the new item.
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.PartID, PartID) Then
                            item = cachedItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(cachedItem.PartID, PartID) Then
                            item = cachedItem
                            Exit For
                        End If
                    End If
                Next

                ' No cache found so we need to make a call to the DB
                If item.MasterData Is Nothing Then

                    ' Reaching here means there was no cache hit, because entries are added to the
                    ' list only after MasterData is assigned. The tick value becomes the id that
                    ' CacheExists looks up.
                    item.CacheItemID = Date.Now.Ticks
                    ' The timeout, expiry minutes and row cap all use the same key 2292. The
                    ' timeout feeds CommandTimeout, and MaxRows drives the truncation below.
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2292)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2292)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(2292)

                    Dim connection As New Connection
                    Dim command As SqlClient.SqlCommand
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dataTable As New DataTable
                    ' The start tick is captured before connecting and passed to every Finalise
                    ' call for this fetch.
                    Dim ticks As Long = Date.Now.Ticks

                    ' Add the parameters to the item so they show in the DAL tracing (if turned on)
                    item.Parameters = item.SQLParameters

                    Try
                        ' The hourglass is shown only on a cache miss, while the hide call in the
                        ' outer Finally runs on every exit, cache hits included.
                        APSV.ShowDALHourGlass?.Invoke

                        If Not connection.OpenConn(_appDbCredentials.Server,
                                                   _appDbCredentials.Database,
                                                   _appDbCredentials.UserName,
                                                   _appDbCredentials.Password) Then

                            ' A failed open becomes a general exception, so the catch below
                            ' records ConnectionError on the item through Finalise instead of
                            ' letting it leave Get.
                            Throw New Exception(connection.ConnectionError)
                        End If

                        command = New SqlClient.SqlCommand With {.Connection = connection.Conn,
                                  .CommandType = CommandType.StoredProcedure,
                                  .CommandTimeout = item.QueryTimeout,
                                  .CommandText = item.ProcName}

                        ' SQLParameters builds new SqlParameter objects on each read, so these are
                        ' separate from the ones stored in item.Parameters. This matters because
                        ' an SqlParameter can belong to only one parameter collection.
                        command.Parameters.AddRange(item.SQLParameters.ToArray)
                        adapter.SelectCommand = command

                        ' BeginLoadData suspends notifications, index maintenance and constraints
                        ' while Fill loads rows, and EndLoadData turns them back on.
                        dataTable.BeginLoadData()
                        adapter.Fill(dataTable)
                        dataTable.EndLoadData()

                        Dim numberOfRows As Integer = dataTable.Rows.Count
                        ' Example: MaxRows 500 and 620 rows returned keeps the first 500 and sets
                        ' IsMaxRows. With MaxRows 0, an empty table with the same columns is kept.
                        If numberOfRows > item.MaxRows Then
                            item.IsMaxRows = True
                            ' Clone is used for a zero or negative cap because CopyToDataTable
                            ' throws on an empty sequence, which Take(0) would produce. With a
                            ' negative cap, any row count, even zero, exceeds it, so IsMaxRows is
                            ' always set.
                            dataTable = If(item.MaxRows <= 0, dataTable.Clone(), dataTable.AsEnumerable.Take(item.MaxRows).CopyToDataTable)
                        End If

                        item.MasterData = dataTable

                        ' The item goes into the cache before Finalise runs, and only on this
                        ' success path. Failed fetches are never cached, so the next Get tries the
                        ' database again.
                        CacheItemList.Add(item)

                        ' Finalise the cache item with success stats
                        item.Finalise(webUserName, ticks)

                    Catch ex As SqlClient.SqlException
                        ' A SqlException goes in the fifth argument and any other exception in the
                        ' fourth, so Finalise receives database errors separately.
                        item.Finalise(webUserName, ticks, Nothing, Nothing, ex)
                    Catch ex As Exception
                        item.Finalise(webUserName, ticks, Nothing, ex)

                    Finally
                        ' This runs even when OpenConn failed, so CloseConn is reached for a
                        ' connection that may never have opened.
                        connection?.CloseConn()
                        connection.Dispose()

                        adapter.Dispose()
                    End Try

                    ' A failed fetch returns at once and skips the max-rows callback.
                    If Not item.Success Then Return (item)
                End If

                ' The callback fires for cached hits as well as fresh fetches whenever the stored
                ' result was truncated.
                If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)

                Return (item)

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Calls usp_SavePart with every field and returns a ProcResult whose ReturnValue is the
        ''' PartID read back from the InputOutput parameter after execution.
        ''' </summary>
        Public Function Save(ByVal OrderTypeID As Integer?,
                                       ByVal PartCode As String,
                                       ByVal PartDetails As String,
                                       ByVal PartID As Integer?,
                                       ByVal PartName As String,
                                       ByVal PartRemarks As String,
                                       ByVal IsActive As Boolean) As ProcResult

            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try
                parameters.Add(Helpers.ParameterHelper.CreateParameter("OrderTypeID", SqlDbType.Int, ParameterDirection.Input, OrderTypeID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("PartCode", SqlDbType.VarChar, ParameterDirection.Input, PartCode))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("PartDetails", SqlDbType.VarChar, ParameterDirection.Input, PartDetails))
                ' PartID is the only InputOutput parameter, and it is the one read back once
                ' ExecuteNonQuery completes.
                parameters.Add(Helpers.ParameterHelper.CreateParameter("PartID", SqlDbType.Int, ParameterDirection.InputOutput, PartID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("PartName", SqlDbType.VarChar, ParameterDirection.Input, PartName))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("PartRemarks", SqlDbType.VarChar, ParameterDirection.Input, PartRemarks))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

                Dim procResult As New ProcResult With {.ProcName = "usp_SavePart",
                                                       .RootName = "Part",
                                                       .Parameters = parameters,
                                                       .ProcType = Constants.Enums.ProcType.SAVE}

                APSV.ShowDALHourGlass?.Invoke

                Dim connection As New Connection
                Dim ticks As Long = Date.Now.Ticks

                Dim command As SqlClient.SqlCommand

                Try
                    If Not connection.OpenConn(_appDbCredentials.Server,
                                               _appDbCredentials.Database,
                                               _appDbCredentials.UserName,
                                               _appDbCredentials.Password) Then

                        Throw New Exception(connection.ConnectionError)
                    End If

                    command = New SqlClient.SqlCommand With {.Connection = connection.Conn,
                              .CommandType = CommandType.StoredProcedure,
                              .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2293),
                              .CommandText = procResult.ProcName}

                    command.Parameters.AddRange(parameters.ToArray)
                    command.ExecuteNonQuery()

                    ' The lookup uses an @ prefix, so it depends on CreateParameter naming the
                    ' parameter that way. A DBNull value becomes an exception that the catch
                    ' records through Finalise, and ReturnValue is left unset.
                    If command.Parameters.Item("@" & "PartID").Value Is DBNull.Value Then
                        Throw New Exception("No value was returned for " & "PartID")
                    End If

                    procResult.ReturnValue = DirectCast(command.Parameters.Item("@" & "PartID").Value, Integer?)

                    procResult.Finalise(webUserName, ticks)

                Catch ex As SqlClient.SqlException
                    procResult.Finalise(webUserName, ticks, Nothing, Nothing, ex)

                Catch ex As Exception
                    procResult.Finalise(webUserName, ticks, Nothing, ex)

                Finally
                    ' Related caches are cleared in Finally, so they are also dropped after a
                    ' failed save, and this happens before the connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()

                    connection?.CloseConn()
                    connection.Dispose()
                End Try

                Return (procResult)

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Calls usp_DeletePart for one PartID. Nothing is read back, so success or failure shows
        ''' only in what Finalise records on the ProcResult.
        ''' </summary>
        Public Function Delete(ByVal PartID As Integer?) As ProcResult
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim webUserName As String = Nothing

            APSV.LastActivityDateTime = Date.Now

            Try
                parameters.Add(Helpers.ParameterHelper.CreateParameter("PartID", SqlDbType.Int, ParameterDirection.Input, PartID))

                Dim procResult As New ProcResult With {.ProcName = "usp_DeletePart",
                                                       .RootName = "Part",
                                                       .Parameters = parameters,
                                                       .ProcType = Constants.Enums.ProcType.DELETE}

                APSV.ShowDALHourGlass?.Invoke

                Dim connection As New Connection
                Dim ticks As Long = Date.Now.Ticks

                Dim command As SqlClient.SqlCommand

                Try
                    If Not connection.OpenConn(_appDbCredentials.Server,
                                       _appDbCredentials.Database,
                                       _appDbCredentials.UserName,
                                       _appDbCredentials.Password) Then

                        Throw New Exception(connection.ConnectionError)
                    End If

                    command = New SqlClient.SqlCommand With {.Connection = connection.Conn,
                              .CommandType = CommandType.StoredProcedure,
                              .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2291),
                              .CommandText = procResult.ProcName}

                    command.Parameters.AddRange(parameters.ToArray)
                    command.ExecuteNonQuery()

                    procResult.Finalise(webUserName, ticks)

                Catch ex As SqlClient.SqlException
                    procResult.Finalise(webUserName, ticks, Nothing, Nothing, ex)

                Catch ex As Exception
                    procResult.Finalise(webUserName, ticks, Nothing, ex)

                Finally
                    ' Clears related caches whether or not the delete succeeded, so a partial
                    ' failure still forces fresh reads.
                    CacheExpiry.ExpireDeleteRelatedCache()

                    connection?.CloseConn()
                    connection.Dispose()
                End Try

                Return (procResult)

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

End Namespace
