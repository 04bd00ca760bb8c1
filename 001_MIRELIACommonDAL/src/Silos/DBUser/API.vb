Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUser

    ''' <summary>
    ''' Data access for users: a cached read through usp_Permissions_GetDBUser, a save through
    ''' usp_Permissions_SaveDBUser and a delete through usp_Permissions_DeleteDBUser.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Credentials are read on every database call to open a new connection for that call; no
        ''' connection outlives a method.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Only Get adds to this list, and only after a successful fill. Save and Delete never
        ''' touch it directly.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has this ID. Because IDs come from
                ' Date.Now.Ticks, two items created in the same tick would make both lookups
                ' False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached item for the same parameters when there is one, otherwise queries the
        ''' database. A failed query returns an item with Success False, and that item is never
        ''' cached.
        ''' </summary>
        Public Function [Get](Optional DBUserID As Integer? = Nothing, Optional IsActive As Boolean = False, Optional IsEngineer As Boolean = False) As CacheItem

            ' The new item is both the search key and, on a cache miss, the item that gets filled
            ' and stored.
            Dim cacheitem = New CacheItem(DBUserID, IsActive, IsEngineer)
            cacheitem.ProcName = "usp_Permissions_GetDBUser"
            cacheitem.RootName = "DBUser"
            cacheitem.RootDisplayName = "DBUser"

            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Get rid of the stale records from the blocking collection
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' The loop bound is read once, so each item present at the start is taken
                    ' once. The default BlockingCollection queue is first-in first-out, so live
                    ' items go back to the end. For example, with 3 items of which 1 has expired,
                    ' 2 remain afterwards.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' The item that expires latest is checked first, so when two items share the same
                ' parameters the fresher one is returned.
                For Each item In CacheItemList.OrderByDescending(Function(n) n.ExpiryDateTime)
                    ' Cache item matches if all parameters match
                    If GeneralHelpers.ExactMatch(item.DBUserID, DBUserID) AndAlso GeneralHelpers.ExactMatch(item.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(item.IsEngineer, IsEngineer) Then
                        ' A matched item always has MasterData set, because items are only added
                        ' after their table is assigned, so the fill below is skipped.
                        cacheitem = item
                        Exit For
                    End If
                Next

                ' Do we need to create this cache item?
                If cacheitem.MasterData Is Nothing Then

                    ' This tick value becomes the ID that CacheExists looks for.
                    cacheitem.CacheItemID = Date.Now.Ticks
                    ' Timeout, expiry and row limit are each looked up by the same key, so these
                    ' three settings travel together for this query.
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2166)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2166)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(2166)

                    Dim conn = New Connection
                    Dim objCmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable
                    Dim start As Long = Date.Now.Ticks
                    ' SQLParameters builds a new list on every read, so the list kept on
                    ' Parameters and the one added to the command later are separate lists.
                    cacheitem.Parameters = cacheitem.SQLParameters

                    Try

                        ' The hourglass is shown only on a cache miss, but the outer Finally hides
                        ' it on every path, cache hits included.
                        APSV.ShowDALHourGlass?.Invoke()
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) = False Then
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
                        ' BeginLoadData and EndLoadData surround the fill so that notifications
                        ' and constraint checks are held until all rows are loaded.
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Was the query truncated?
                        If dt.Rows.Count > cacheitem.MaxRows Then
                            ' With MaxRows 100 and 150 rows returned, the first 100 are kept and
                            ' IsMaxRows is set. A MaxRows of 0 or below takes the Clone branch, an
                            ' empty table with the same columns, because CopyToDataTable throws on
                            ' an empty sequence.
                            cacheitem.IsMaxRows = True
                            dt = If(cacheitem.MaxRows <= 0, dt.Clone(), (From n In dt
                                  Take cacheitem.MaxRows).CopyToDataTable)
                        End If

                        ' Add the cache item successfully
                        cacheitem.MasterData = dt
                        ' The item is added before Finalise runs, and only this success path adds
                        ' it, so a failed query is never cached.
                        CacheItemList.Add(cacheitem)
                        cacheitem.Finalise(webUserName, start)

                    Catch ex As SqlException
                        ' The SqlException goes in a later argument slot than the general
                        ' exception at the next catch, so Finalise tells the two apart.
                        cacheitem.Finalise(webUserName, start, , , ex)
                    Catch ex As Exception
                        cacheitem.Finalise(webUserName, start, , ex)
                    Finally
                        ' CloseConn and Dispose run in Finally, so the connection is released
                        ' after a failed open as well.
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed fill returns at once, without reaching the max-rows handler.
                    If cacheitem.Success = False Then Return cacheitem

                End If

                ' The handler runs every time a truncated item is returned, including later cache
                ' hits on the same item.
                If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitem)

                Return cacheitem

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Saves one user. A Nothing DBUserID adds a new user; the procedure hands the saved ID
        ''' back in ReturnValue.
        ''' </summary>
        Public Function Save(DBUserID As Integer?, DisplayName As String, EmailAddress As String, IsActive As Boolean, IsEngineer As Boolean, IsRelationshipContact As Boolean, OfficePhone As String, RegionID As Integer?, UserInitials As String, UserName As String, UserRoleID As Integer?, HasTwoFactor As Boolean) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                ' DBUserID is the only InputOutput parameter. Nothing asks the procedure to add a
                ' user, and the saved ID is read back from this parameter after the call.
                params.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                params.Add(ParameterHelper.CreateParameter("DisplayName", SqlDbType.VarChar, ParameterDirection.Input, DisplayName))
                params.Add(ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
                params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                params.Add(ParameterHelper.CreateParameter("IsEngineer", SqlDbType.Bit, ParameterDirection.Input, IsEngineer))
                params.Add(ParameterHelper.CreateParameter("IsRelationshipContact", SqlDbType.Bit, ParameterDirection.Input, IsRelationshipContact))
                params.Add(ParameterHelper.CreateParameter("OfficePhone", SqlDbType.VarChar, ParameterDirection.Input, OfficePhone))
                params.Add(ParameterHelper.CreateParameter("RegionID", SqlDbType.Int, ParameterDirection.Input, RegionID))
                params.Add(ParameterHelper.CreateParameter("UserInitials", SqlDbType.VarChar, ParameterDirection.Input, UserInitials))
                params.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
                params.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
                params.Add(ParameterHelper.CreateParameter("HasTwoFactor", SqlDbType.Bit, ParameterDirection.Input, HasTwoFactor))
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_Permissions_SaveDBUser",
                    .RootName = "DBUser",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                Dim start As Long = Date.Now.Ticks

                Try

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2133),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    objCmd.ExecuteNonQuery()

                    ' The procedure hands the saved ID back through the same parameter
                    If objCmd.Parameters("@DBUserID").Value Is DBNull.Value Then
                        ' A DBNull ID becomes a general exception, so the call is recorded as
                        ' failed even though the procedure itself raised no error.
                        Throw New Exception("No value was returned for DBUserID")
                    Else
                        ' The value comes back as a boxed Integer, which DirectCast unboxes into
                        ' Integer?.
                        procResult.ReturnValue = DirectCast(objCmd.Parameters("@DBUserID").Value, Integer?)
                    End If

                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Save-related caches are cleared in Finally, after a failure as well as after
                    ' a success.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Runs usp_Permissions_DeleteDBUser. Failures are recorded on the returned ProcResult
        ''' rather than thrown.
        ''' </summary>
        Public Function Delete(DBUserID As Integer?) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                ' Delete sends DBUserID as input only, so no value is read back and ReturnValue is
                ' left unset.
                params.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_Permissions_DeleteDBUser",
                    .RootName = "DBUser",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.DELETE
                }

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                Dim start As Long = Date.Now.Ticks

                Try

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2334),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    objCmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Delete clears caches through its own ExpireDeleteRelatedCache, not the save
                    ' routine, and does so on every outcome.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                ' As in Save, hiding the hourglass in the outer Finally keeps it from staying on
                ' after any exception, including one raised while building parameters.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
