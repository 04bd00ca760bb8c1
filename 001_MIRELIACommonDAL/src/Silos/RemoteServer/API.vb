Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.RemoteServer

    ''' <summary>
    ''' Data access for the remote servers (email, blob storage) and their sign-in settings: a
    ''' cached read through usp_System_GetRemoteServer and a save through usp_System_SaveRemoteServer.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Set once by the constructor and used by both Get and Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Cached RemoteServer reads. CacheExpiry.ExpireSaveRelatedCache empties this list through
        ''' APSV.DataLayer.RemoteServer.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "RemoteServer"

        ''' <summary>
        ''' True only when a single cached item has this ID. Duplicates or no match give False.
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
        Public Function [Get](Optional RemoteServerID As Integer? = Nothing, Optional RemoteServerTypeID As Integer? = Nothing) As CacheItem

            ' Both IDs are stored on the new item so that later calls can match on them.
            Dim cacheitem = New CacheItem(RemoteServerID, RemoteServerTypeID)
            cacheitem.ProcName = "usp_System_GetRemoteServer"
            cacheitem.RootName = "RemoteServer"
            cacheitem.RootDisplayName = "RemoteServer"

            Dim webUserName As String = Nothing
            ' Activity is recorded on every call, whether or not the cache answers it.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Get rid of the stale records from the blocking collection
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Each entry is taken from the front once. Live entries are put back at the
                    ' back, and expired entries are dropped.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Newest expiry first. A match needs both RemoteServerID and RemoteServerTypeID to
                ' agree; a matched item already holds MasterData, so no query runs.
                For Each item In CacheItemList.OrderByDescending(Function(n) n.ExpiryDateTime)
                    ' Cache item matches if all parameters match
                    If GeneralHelpers.ExactMatch(item.RemoteServerID, RemoteServerID) AndAlso GeneralHelpers.ExactMatch(item.RemoteServerTypeID, RemoteServerTypeID) Then
                        cacheitem = item
                        Exit For
                    End If
                Next

                ' Do we need to create this cache item?
                If cacheitem.MasterData Is Nothing Then

                    ' The tick count becomes the item ID that CacheExists looks up.
                    cacheitem.CacheItemID = Date.Now.Ticks
                    ' Key 10886 supplies the timeout, the expiry minutes and the row limit.
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(10886)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(10886)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(10886)

                    Dim conn = New Connection
                    Dim objCmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable
                    Dim start As Long = Date.Now.Ticks
                    cacheitem.Parameters = cacheitem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) = False Then
                            ' A failed open is rethrown so the generic catch records the
                            ' connection error.
                            Throw New Exception(conn.ConnectionError)
                        End If

                        objCmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheitem.QueryTimeout,
                            .CommandText = cacheitem.ProcName
                        }
                        ' The procedure's parameters come from the item's SQLParameters.
                        objCmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)
                        da.SelectCommand = objCmd

                        ' Constraints and notifications are suspended while loading. Any
                        ' constraint error appears at EndLoadData and is caught below.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Was the query truncated?
                        If dt.Rows.Count > cacheitem.MaxRows Then
                            cacheitem.IsMaxRows = True
                            ' With MaxRows 50 and 80 rows, 50 rows remain. MaxRows 0 or less keeps
                            ' only the column layout through Clone.
                            dt = If(cacheitem.MaxRows <= 0, dt.Clone(), (From n In dt
                                  Take cacheitem.MaxRows).CopyToDataTable)
                        End If

                        ' Add the cache item successfully
                        cacheitem.MasterData = dt
                        ' Only a complete, successful read is cached. Finalise runs after the Add.
                        CacheItemList.Add(cacheitem)
                        cacheitem.Finalise(webUserName, start)

                    Catch ex As SqlException
                        ' SqlException goes into the fifth Finalise argument, other exceptions
                        ' into the fourth.
                        cacheitem.Finalise(webUserName, start, , , ex)
                    Catch ex As Exception
                        cacheitem.Finalise(webUserName, start, , ex)
                    Finally
                        ' Closes the connection and disposes the adapter on every path.
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed read returns early, skipping the max-rows callback.
                    If cacheitem.Success = False Then Return cacheitem

                End If

                ' Fires on cache hits too, because IsMaxRows stays on the cached item.
                If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitem)

                ' No ApplyLinq step here: on a hit, the caller gets the cached instance itself,
                ' shared with later hits.
                Return cacheitem

            Finally
                ' Runs on every exit, including cache hits that never invoked ShowDALHourGlass.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Saves one remote server. A Nothing RemoteServerID adds a new one; the procedure hands the
        ''' saved ID back in ReturnValue.
        ''' </summary>
        Public Function Save(AdminName As String, DisplayName As String, EmailSignature As String, IsSecure As Boolean, LoginPassword As String, Port As Integer?, RemoteServerID As Integer?, RemoteServerTypeID As Integer?, RootFolder As String, ServerName As String, UNCFolder As String, UserName As String) As ProcResult

            ' The parameter list goes both onto the ProcResult and onto the command.
            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                ' Parameters are added alphabetically. For a stored procedure, SqlClient binds
                ' them by name, so their order does not matter.
                params.Add(ParameterHelper.CreateParameter("AdminName", SqlDbType.VarChar, ParameterDirection.Input, AdminName))
                params.Add(ParameterHelper.CreateParameter("DisplayName", SqlDbType.VarChar, ParameterDirection.Input, DisplayName))
                params.Add(ParameterHelper.CreateParameter("EmailSignature", SqlDbType.VarChar, ParameterDirection.Input, EmailSignature))
                params.Add(ParameterHelper.CreateParameter("IsSecure", SqlDbType.Bit, ParameterDirection.Input, IsSecure))
                params.Add(ParameterHelper.CreateParameter("LoginPassword", SqlDbType.VarChar, ParameterDirection.Input, LoginPassword))
                params.Add(ParameterHelper.CreateParameter("Port", SqlDbType.Int, ParameterDirection.Input, Port))
                ' InputOutput: the caller's ID goes in, and the ID the procedure writes back is
                ' read after execution.
                params.Add(ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.InputOutput, RemoteServerID))
                params.Add(ParameterHelper.CreateParameter("RemoteServerTypeID", SqlDbType.Int, ParameterDirection.Input, RemoteServerTypeID))
                params.Add(ParameterHelper.CreateParameter("RootFolder", SqlDbType.VarChar, ParameterDirection.Input, RootFolder))
                params.Add(ParameterHelper.CreateParameter("ServerName", SqlDbType.VarChar, ParameterDirection.Input, ServerName))
                params.Add(ParameterHelper.CreateParameter("UNCFolder", SqlDbType.VarChar, ParameterDirection.Input, UNCFolder))
                params.Add(ParameterHelper.CreateParameter("UserName", SqlDbType.VarChar, ParameterDirection.Input, UserName))
                ' IsHideParameterText is set on this save, whose parameters include LoginPassword.
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_System_SaveRemoteServer",
                    .RootName = "RemoteServer",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE,
                    .IsHideParameterText = True
                }

                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                ' Stays Nothing if the open fails before the command is built.
                Dim objCmd As SqlCommand = Nothing
                ' Start ticks are handed to Finalise.
                Dim start As Long = Date.Now.Ticks

                Try

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        ' A failed open becomes an exception, so the generic catch records the
                        ' connection error.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' The timeout comes from key 10888.
                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(10888),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    objCmd.ExecuteNonQuery()

                    ' The procedure hands the saved ID back through the same parameter
                    If objCmd.Parameters("@RemoteServerID").Value Is DBNull.Value Then
                        ' A DBNull output is treated as a failed save and recorded through the
                        ' generic catch.
                        Throw New Exception("No value was returned for RemoteServerID")
                    Else
                        ' DirectCast unboxes the returned Int into an Integer?. DBNull was already
                        ' excluded above.
                        procResult.ReturnValue = DirectCast(objCmd.Parameters("@RemoteServerID").Value, Integer?)
                    End If

                    ' Finalise is reached only after the ID has been read.
                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    ' SQL errors and other errors go into separate Finalise arguments.
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Runs even when the save fails, so the next Get reloads from the database.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    ' The connection is disposed after the cache is cleared.
                    conn.Dispose()
                End Try

                ' The result is returned in every case; errors are never rethrown.
                Return procResult

            Finally
                ' Hides the hourglass on every exit from Save.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    ''' <summary>
    ''' Clears the remote server cache once a server changes.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties every cached RemoteServer read, whatever its parameters, through the API held by
        ''' APSV.DataLayer.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.RemoteServer.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
