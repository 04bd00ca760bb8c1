Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Title

    ''' <summary>
    ''' Data access for titles: a cached read through usp_GetTitle, and saves and deletes that clear
    ''' the related caches.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Taken once at construction and used to open the connection in Get, Save and Delete.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Holds successful Get results for both IsActive values. Title's CacheExpiry clears this
        ''' list, together with Contact's list, after every Save and Delete.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Title"

        ''' <summary>
        ''' True only when exactly one entry carries the given ID. No match and two entries sharing
        ''' an ID both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached item for the same parameters when there is one, otherwise queries the
        ''' database. A failed query returns an item with Success False, and that item is never
        ''' cached.
        ''' </summary>
        Public Function [Get](Optional IsActive As Boolean = False) As CacheItem

            ' IsActive is both the procedure parameter and the key the cache lookup below
            ' compares. With the default False, ApplyLinq keeps every row.
            Dim cacheitem = New CacheItem(IsActive)
            cacheitem.ProcName = "usp_GetTitle"
            cacheitem.RootName = "Title"
            cacheitem.RootDisplayName = "Title"

            Dim webUserName As String = Nothing
            ' Set before the cache is checked, so a read answered from the cache also counts as
            ' activity.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Get rid of the stale records from the blocking collection
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' One pass for each item counted at the start. Each pass takes one item and
                    ' puts it back only if it has not expired.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Newest expiry first, so when two live entries both pass the ExactMatch check on
                ' IsActive, the later one answers.
                For Each item In CacheItemList.OrderByDescending(Function(n) n.ExpiryDateTime)
                    ' Cache item matches if all parameters match
                    If GeneralHelpers.ExactMatch(item.IsActive, IsActive) Then
                        cacheitem = item
                        Exit For
                    End If
                Next

                ' Do we need to create this cache item?
                If cacheitem.MasterData Is Nothing Then

                    ' The tick becomes the ID that CacheExists looks up. The three settings that
                    ' follow are read with one shared key.
                    cacheitem.CacheItemID = Date.Now.Ticks
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2220)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2220)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(2220)

                    Dim conn = New Connection
                    Dim objCmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable
                    Dim start As Long = Date.Now.Ticks
                    ' SQLParameters builds a new list on every read, so the stored list and the
                    ' command's list hold separate objects.
                    cacheitem.Parameters = cacheitem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) = False Then
                            ' A failed open becomes an exception carrying the connection's error
                            ' text, which the general handler passes to Finalise.
                            Throw New Exception(conn.ConnectionError)
                        End If

                        objCmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheitem.QueryTimeout,
                            .CommandText = cacheitem.ProcName
                        }
                        objCmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)
                        da.SelectCommand = objCmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Was the query truncated?
                        If dt.Rows.Count > cacheitem.MaxRows Then
                            ' Example: with MaxRows 50 and 80 rows returned, the first 50 are kept
                            ' and IsMaxRows is set. With MaxRows 0 or less, an empty clone is
                            ' kept, because CopyToDataTable throws on no rows.
                            cacheitem.IsMaxRows = True
                            dt = If(cacheitem.MaxRows <= 0, dt.Clone(), (From n In dt
                                  Take cacheitem.MaxRows).CopyToDataTable)
                        End If

                        ' Add the cache item successfully
                        cacheitem.MasterData = dt
                        ' Only a fill that succeeds reaches this line, so a failed item never
                        ' enters the list.
                        CacheItemList.Add(cacheitem)
                        cacheitem.Finalise(webUserName, start)

                    Catch ex As SqlException
                        cacheitem.Finalise(webUserName, start, , , ex)
                    Catch ex As Exception
                        cacheitem.Finalise(webUserName, start, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' Returns the failed item itself and skips both the max-rows handler and
                    ' ApplyLinq.
                    If cacheitem.Success = False Then Return cacheitem

                End If

                If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitem)

                ' ApplyLinq copies rows into a new item, so callers never hold the cached table.
                ' Example: 10 cached rows with 7 active give 7 rows for True and all 10 for False.
                Return cacheitem.ApplyLinq(IsActive)

            Finally
                ' Runs on every exit, even on a cache hit where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' On success, ReturnValue holds the TitleID the procedure wrote back. Errors come back
        ''' inside the ProcResult rather than being thrown.
        ''' </summary>
        Public Function Save(TitleID As Integer?,
                             TitleName As String,
                             IsActive As Boolean) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim ret As ProcResult
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now

            Try

                ' InputOutput lets the procedure write the ID back, and it is read after execution.
                params.Add(ParameterHelper.CreateParameter("TitleID", SqlDbType.Int, ParameterDirection.InputOutput, TitleID))
                params.Add(ParameterHelper.CreateParameter("TitleName", SqlDbType.VarChar, ParameterDirection.Input, TitleName))
                params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))

                ' The ProcResult holds the same parameter objects the command later receives, so
                ' values the procedure writes back can also be seen through ret.Parameters.
                ret = New ProcResult With {.ProcName = "usp_SaveTitle", .RootName = "Title", .Parameters = params, .ProcType = Enums.ProcType.SAVE}

                ' Shown only once the parameters are built, and hidden by the outer Finally
                ' whatever happens after.
                APSV.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim startTime As Long = Date.Now.Ticks

                Try

                    ' A failed open becomes an exception that the general handler turns into a
                    ' failed ProcResult.
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    ' The timeout for Save is read with its own key. No expiry or row limit
                    ' applies, because nothing is cached.
                    cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2224), .CommandText = ret.ProcName}

                    cmd.Parameters.AddRange(params.ToArray)
                    ' No rows are read; the only result is the value written back into the TitleID
                    ' parameter.
                    cmd.ExecuteNonQuery()

                    ' The lookup uses the @ name, so it relies on the name CreateParameter gives the
                    ' parameter. A DBNull result is treated as a failed save.
                    If cmd.Parameters("@TitleID").Value Is DBNull.Value Then
                        ' This throw is caught by the general Exception handler below, so a
                        ' missing ID gives a failed ProcResult, not an error to the caller.
                        Throw New Exception("No value was returned for TitleID")
                    Else
                        ' Example: saving a new title with TitleID Nothing, where the procedure
                        ' writes back 42, gives a ReturnValue of 42.
                        ret.ReturnValue = CType(cmd.Parameters("@TitleID").Value, Integer?)
                    End If

                    ret.Finalise(webUserName, startTime, Nothing, Nothing, Nothing, False)

                Catch e As SqlException
                    ' SQL errors go to Finalise in the fifth argument and other errors in the
                    ' fourth.
                    ret.Finalise(webUserName, startTime, Nothing, Nothing, e, False)
                Catch e As Exception
                    ret.Finalise(webUserName, startTime, Nothing, e, Nothing, False)
                Finally
                    ' In Finally, so related caches are cleared even when the save fails.
                    CacheExpiry.ExpireSaveRelatedCache()
                    ' The connection is closed and disposed only after the related caches have
                    ' been cleared.
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                ' Errors from opening the connection or running the procedure are caught above, so
                ' they reach the caller only through this result.
                Return ret

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' TitleID is input only, so nothing is read back and ReturnValue is left unset.
        ''' </summary>
        Public Function Delete(TitleID As Integer?) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim ret As ProcResult
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now

            Try

                params.Add(ParameterHelper.CreateParameter("TitleID", SqlDbType.Int, ParameterDirection.Input, TitleID))

                ' The procedure name comes from ret.ProcName, and ProcType marks the result as a
                ' delete.
                ret = New ProcResult With {.ProcName = "usp_DeleteTitle", .RootName = "Title", .Parameters = params, .ProcType = Enums.ProcType.DELETE}

                APSV.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim startTime As Long = Date.Now.Ticks

                Try

                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    End If

                    ' The timeout for Delete is read with its own key, separate from the keys for
                    ' Save and Get.
                    cmd = New SqlCommand With {.Connection = cn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2228), .CommandText = ret.ProcName}
                    cmd.Parameters.AddRange(params.ToArray)
                    ' Whether any row was removed is not checked; the result shows only whether
                    ' the call raised an error.
                    cmd.ExecuteNonQuery()

                    ret.Finalise(webUserName, startTime, Nothing, Nothing, Nothing, False)

                Catch e As SqlException
                    ret.Finalise(webUserName, startTime, Nothing, Nothing, e, False)
                Catch e As Exception
                    ' Exceptions that are not SQL errors, including a failed open, go to Finalise
                    ' in the fourth argument.
                    ret.Finalise(webUserName, startTime, Nothing, e, Nothing, False)
                Finally
                    ' In Finally, so related caches are cleared even when the delete fails.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    ' Runs after the caches are cleared, on both success and failure.
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                ' Errors from the procedure reach the caller only through this result.
                Return ret

            Finally
                ' Hides the hourglass on every exit, including when building the parameters throws
                ' before it was shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
