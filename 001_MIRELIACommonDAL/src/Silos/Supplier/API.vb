Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Supplier

    ''' <summary>
    ''' Data access for suppliers: a cached read through usp_GetSupplier, a save through
    ''' usp_SaveSupplier and a delete through usp_DeleteSupplier.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Each operation opens its own connection from these details and closes it before
        ''' returning.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Holds only successful reads from Get. Save and Delete never write to it directly.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Supplier"

        ''' <summary>
        ''' True only when exactly one cached item has this ID; zero matches, or two items created
        ''' in the same tick, give False.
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
        Public Function [Get](Optional SupplierID As Integer? = Nothing) As CacheItem

            ' Starts as an uncached item for this SupplierID; a matching cached item replaces it
            ' below.
            Dim cacheitem = New CacheItem(SupplierID)
            cacheitem.ProcName = "usp_GetSupplier"
            cacheitem.RootName = "Supplier"
            cacheitem.RootDisplayName = "Supplier"

            Dim webUserName As String = Nothing
            ' Recorded whether or not the database is reached.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Get rid of the stale records from the blocking collection
                For i As Integer = 1 To CacheItemList.Count
                    ' Takes each item once, counted from the size at loop start, and re-adds only
                    ' items whose expiry is still in the future. For example, 3 items with 2
                    ' expired leave 1.
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Latest expiry first, so the longest-lived match wins when there are several for
                ' the same SupplierID.
                For Each item In CacheItemList.OrderByDescending(Function(n) n.ExpiryDateTime)
                    ' Cache item matches if all parameters match
                    If GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                        cacheitem = item
                        Exit For
                    End If
                Next

                ' Do we need to create this cache item?
                If cacheitem.MasterData Is Nothing Then

                    ' A cache miss: a cached item always carries MasterData, while a fresh one
                    ' does not. The tick count serves as the new item's ID.
                    cacheitem.CacheItemID = Date.Now.Ticks
                    ' Timeout, lifetime and row cap for the read come from one key, which is
                    ' separate from the keys that Save and Delete use.
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2330)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2330)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(2330)

                    Dim conn = New Connection
                    Dim objCmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable
                    Dim start As Long = Date.Now.Ticks
                    ' SQLParameters builds a new list each time it is read, so this stored copy is
                    ' distinct from the list added to the command below.
                    cacheitem.Parameters = cacheitem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) = False Then
                            ' A failed open becomes an ordinary exception, which is recorded
                            ' through Finalise in the generic catch.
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
                        ' Fills between BeginLoadData and EndLoadData so notifications and
                        ' constraints are held off while the rows load.
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Was the query truncated?
                        If dt.Rows.Count > cacheitem.MaxRows Then
                            ' Over the cap: with MaxRows 100 and 150 rows, 100 are kept. A cap of
                            ' 0 or less with any rows gives an empty clone that keeps the columns.
                            cacheitem.IsMaxRows = True
                            dt = If(cacheitem.MaxRows <= 0, dt.Clone(), (From n In dt
                                  Take cacheitem.MaxRows).CopyToDataTable)
                        End If

                        ' Add the cache item successfully
                        cacheitem.MasterData = dt
                        ' Added only after MasterData is set, which is what later Gets test to
                        ' recognise a hit.
                        CacheItemList.Add(cacheitem)
                        cacheitem.Finalise(webUserName, start)

                    Catch ex As SqlException
                        ' SqlExceptions go in the fifth argument and other errors in the fourth;
                        ' neither path adds the item to the cache.
                        cacheitem.Finalise(webUserName, start, , , ex)
                    Catch ex As Exception
                        cacheitem.Finalise(webUserName, start, , ex)
                    Finally
                        ' Closes the connection and releases the adapter on every outcome.
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed read returns without invoking the row-cap handler.
                    If cacheitem.Success = False Then Return cacheitem

                End If

                ' Also runs on cache hits, since the flag stays on the cached item.
                If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitem)

                Return cacheitem

            Finally
                ' Runs on every return path, including cache hits where nothing was shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Saves one supplier. A Nothing SupplierID adds a new supplier; the procedure hands the
        ''' saved ID back in ReturnValue.
        ''' </summary>
        Public Function Save(InvoiceAddressID As Integer?, MainAddressID As Integer?, SupplierID As Integer?, SupplierName As String, SupplierNotes As String, TelephoneNumber As String, VATNumber As String) As ProcResult

            ' The parameters are built in the order the procedure call lists them; the list is
            ' also kept on the ProcResult.
            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                params.Add(ParameterHelper.CreateParameter("InvoiceAddressID", SqlDbType.Int, ParameterDirection.Input, InvoiceAddressID))
                params.Add(ParameterHelper.CreateParameter("MainAddressID", SqlDbType.Int, ParameterDirection.Input, MainAddressID))
                ' InputOutput: the value goes in, and the procedure writes the saved ID back into
                ' this same parameter.
                params.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.InputOutput, SupplierID))
                params.Add(ParameterHelper.CreateParameter("SupplierName", SqlDbType.VarChar, ParameterDirection.Input, SupplierName))
                params.Add(ParameterHelper.CreateParameter("SupplierNotes", SqlDbType.VarChar, ParameterDirection.Input, SupplierNotes))
                params.Add(ParameterHelper.CreateParameter("TelephoneNumber", SqlDbType.VarChar, ParameterDirection.Input, TelephoneNumber))
                params.Add(ParameterHelper.CreateParameter("VATNumber", SqlDbType.VarChar, ParameterDirection.Input, VATNumber))
                ' The ProcResult records the call's name, parameters and type, and Finalise
                ' records its outcome; this object is what Save returns.
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_SaveSupplier",
                    .RootName = "Supplier",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' Shown before the connection opens; the outer Finally hides it even if a later
                ' step throws.
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                Dim start As Long = Date.Now.Ticks

                Try

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' The timeout is read under its own key, not the one Get uses.
                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2336),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    ' No result set is read; the only output taken is the SupplierID parameter.
                    objCmd.ExecuteNonQuery()

                    ' The procedure hands the saved ID back through the same parameter
                    If objCmd.Parameters("@SupplierID").Value Is DBNull.Value Then
                        ' A DBNull output counts as a failure. The throw lands in the generic
                        ' catch, so ReturnValue stays unset and the error is recorded on the
                        ' result.
                        Throw New Exception("No value was returned for SupplierID")
                    Else
                        ' DirectCast accepts the boxed Integer held by the parameter. A value of
                        ' any other type would raise InvalidCastException, which the catch below
                        ' also records.
                        procResult.ReturnValue = DirectCast(objCmd.Parameters("@SupplierID").Value, Integer?)
                    End If

                    ' Reached only after ReturnValue has been set.
                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    ' SqlException goes in the fifth argument and other exceptions in the fourth,
                    ' as in Get.
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Runs before the connection closes and on every outcome, so the save-related
                    ' expiry happens even when the save failed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                ' Errors never escape Save; each one is recorded on this ProcResult.
                Return procResult

            Finally
                ' Hides the hourglass on every path, including an exception thrown while the
                ' parameters are built.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Runs usp_DeleteSupplier. Failures are recorded on the returned ProcResult rather than
        ''' thrown.
        ''' </summary>
        Public Function Delete(SupplierID As Integer?) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                ' Input only; Delete reads nothing back from the procedure.
                params.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_DeleteSupplier",
                    .RootName = "Supplier",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.DELETE
                }

                ' Shown before the connection opens and hidden by the outer Finally.
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                Dim start As Long = Date.Now.Ticks

                Try

                    ' A failed open is raised here and recorded through the generic catch.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' The timeout key differs from the ones Get and Save use.
                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2333),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    ' Success depends only on this call completing without an exception.
                    objCmd.ExecuteNonQuery()

                    ' Records the completed call; ReturnValue is never set by Delete.
                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    ' SqlException goes in the fifth argument and any other error in the fourth.
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' The delete-related expiry runs on every outcome, before the connection is
                    ' closed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                ' Failures are on the result, never thrown.
                Return procResult

            Finally
                ' Runs on every return path.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
