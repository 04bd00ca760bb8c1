Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUserRoleSecurity

    ''' <summary>
    ''' Data access for one role permission: a cached read through usp_Permissions_GetDBUserRoleSecurity and a save of its permission type through usp_Permissions_SaveDBUserRoleSecurity.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Credentials for the connections that Get and Save open, each opened and closed within
        ''' one call.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Get prunes expired items from it and adds each successful read; entries are keyed by
        ''' UserRoleSecurityID alone.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUserRoleSecurity"

        ''' <summary>
        ''' True only when exactly one cached item has this ID, which Get sets from Date.Now.Ticks.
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
        Public Function [Get](Optional UserRoleSecurityID As Integer? = Nothing) As CacheItem

            ' The new item holds UserRoleSecurityID for matching and for the procedure's single
            ' parameter; a cached match replaces it.
            Dim cacheitem = New CacheItem(UserRoleSecurityID)
            cacheitem.ProcName = "usp_Permissions_GetDBUserRoleSecurity"
            cacheitem.RootName = "DBUserRoleSecurity"
            cacheitem.RootDisplayName = "DBUserRoleSecurity"

            Dim webUserName As String = Nothing
            ' Stamped on every call, hits included.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Get rid of the stale records from the blocking collection
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Count is read once, so each item present at the start is taken once and put
                    ' back only while its ExpiryDateTime is still ahead; 4 items with 1 expired
                    ' gives 4 takes and 3 adds.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' The newest expiry wins when more than one item matches.
                For Each item In CacheItemList.OrderByDescending(Function(n) n.ExpiryDateTime)
                    ' Cache item matches if all parameters match
                    If GeneralHelpers.ExactMatch(item.UserRoleSecurityID, UserRoleSecurityID) Then
                        ' A cached item already has MasterData, so no query runs for it.
                        cacheitem = item
                        Exit For
                    End If
                Next

                ' Do we need to create this cache item?
                If cacheitem.MasterData Is Nothing Then

                    ' This tick value is the ID that CacheExists checks.
                    cacheitem.CacheItemID = Date.Now.Ticks
                    ' Timeout, cache expiry and row cap are read from the data layer under one
                    ' key.
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2161)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2161)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(2161)

                    Dim conn = New Connection
                    Dim objCmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable
                    Dim start As Long = Date.Now.Ticks
                    ' SQLParameters returns new objects on each read, so this list and the
                    ' command's parameters below are separate.
                    cacheitem.Parameters = cacheitem.SQLParameters

                    Try

                        ' Hidden again by the outer Finally, which also runs on cache hits.
                        APSV.ShowDALHourGlass?.Invoke()
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) = False Then
                            ' Converts a failed open into an exception so it takes the same
                            ' Finalise path as a query error.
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
                        ' Constraints and notifications are off during Fill and are checked again
                        ' here.
                        dt.EndLoadData()

                        ' Was the query truncated?
                        If dt.Rows.Count > cacheitem.MaxRows Then
                            cacheitem.IsMaxRows = True
                            ' 80 rows against MaxRows 50 keeps the first 50 and sets IsMaxRows; a
                            ' cap of 0 or less keeps only the columns through Clone, because
                            ' CopyToDataTable throws when no rows are taken.
                            dt = If(cacheitem.MaxRows <= 0, dt.Clone(), (From n In dt
                                  Take cacheitem.MaxRows).CopyToDataTable)
                        End If

                        ' Add the cache item successfully
                        cacheitem.MasterData = dt
                        ' Added only after Fill and truncation succeed.
                        CacheItemList.Add(cacheitem)
                        cacheitem.Finalise(webUserName, start)

                    Catch ex As SqlException
                        ' SQL errors go to Finalise's fifth argument, other errors to its fourth.
                        cacheitem.Finalise(webUserName, start, , , ex)
                    Catch ex As Exception
                        cacheitem.Finalise(webUserName, start, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' Failed reads return before the max-rows handler.
                    If cacheitem.Success = False Then Return cacheitem

                End If

                ' Runs on every hit of a truncated item, since IsMaxRows is kept on it.
                If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitem)

                Return cacheitem

            Finally
                ' Runs on every exit, matching the hourglass shown above.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Saves one user. A Nothing DBUserID adds a new user; the procedure hands the saved ID
        ''' back in ReturnValue.
        ''' </summary>
        ''' <summary>
        ''' Saves the permission type of one role and security group; it takes effect at the role's next login.
        ''' </summary>
        Public Function Save(UserRoleSecurityID As Integer?, PermissionTypeID As Integer?) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                ' InputOutput: the ID goes in and the procedure writes the saved ID back into the
                ' same parameter, which is read after the call.
                params.Add(ParameterHelper.CreateParameter("UserRoleSecurityID", SqlDbType.Int, ParameterDirection.InputOutput, UserRoleSecurityID))
                params.Add(ParameterHelper.CreateParameter("PermissionTypeID", SqlDbType.Int, ParameterDirection.Input, PermissionTypeID))
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_Permissions_SaveDBUserRoleSecurity",
                    .RootName = "DBUserRoleSecurity",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' Shown before the connection opens and hidden by the outer Finally.
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                Dim start As Long = Date.Now.Ticks

                Try

                    ' A failed open is thrown so it reaches Finalise through the general catch.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2153),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    objCmd.ExecuteNonQuery()

                    ' The procedure hands the saved ID back through the same parameter
                    If objCmd.Parameters("@UserRoleSecurityID").Value Is DBNull.Value Then
                        ' An empty output is treated as a failure: the exception goes to
                        ' Finalise's fourth argument and ReturnValue stays unset.
                        Throw New Exception("No value was returned for UserRoleSecurityID")
                    Else
                        ' The output value is unboxed to Integer? and handed back as ReturnValue.
                        procResult.ReturnValue = DirectCast(objCmd.Parameters("@UserRoleSecurityID").Value, Integer?)
                    End If

                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' In the Finally, so related caches expire whether the save succeeded or not.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                ' Returned after the Finally, so cache expiry has already run.
                Return procResult

            Finally
                ' Hides the hourglass on every exit from Save.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Runs usp_Permissions_DeleteDBUser. Failures are recorded on the returned ProcResult
        ''' rather than thrown.
        ''' </summary>
    End Class

End Namespace
