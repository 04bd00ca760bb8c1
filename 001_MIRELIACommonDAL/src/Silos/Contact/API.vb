Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Contact

    ''' <summary>
    ''' Data access for the contacts of clients and suppliers: a cached read through usp_GetContact,
    ''' a save through usp_SaveContact and a delete through usp_DeleteContact.
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Connection details used by Get, Save and Delete alike.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Per-instance cache of Get results. Each entry keeps the four filter values it was loaded
        ''' for.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Contact"

        ''' <summary>
        ''' True only when exactly one cached item has this ID. IDs are load times in ticks.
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
        Public Function [Get](Optional ClientID As Integer? = Nothing, Optional ContactID As Integer? = Nothing, Optional IsActive As Boolean = False, Optional SupplierID As Integer? = Nothing) As CacheItem

            ' The new item carries the four arguments. If it is queried and cached, later calls
            ' with the same values can match it.
            Dim cacheitem = New CacheItem(ClientID, ContactID, IsActive, SupplierID)
            cacheitem.ProcName = "usp_GetContact"
            cacheitem.RootName = "Contact"
            cacheitem.RootDisplayName = "Contact"

            Dim webUserName As String = Nothing
            ' Set before the cache is checked, so cache hits count as activity too.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Get rid of the stale records from the blocking collection
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    ' Takes each item once and re-adds only those whose ExpiryDateTime is still
                    ' ahead of now. With the default FIFO queue behind BlockingCollection, Count
                    ' passes cover each item that was there at the start.
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Newest expiry first, so if more than one cached item matches all four arguments,
                ' the most recently loaded one is used.
                For Each item In CacheItemList.OrderByDescending(Function(n) n.ExpiryDateTime)
                    ' Cache item matches if all parameters match
                    If GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(item.ContactID, ContactID) AndAlso GeneralHelpers.ExactMatch(item.IsActive, IsActive) AndAlso GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                        ' A matched item has MasterData, so the database query below is skipped.
                        cacheitem = item
                        Exit For
                    End If
                Next

                ' Do we need to create this cache item?
                If cacheitem.MasterData Is Nothing Then

                    ' The load time in ticks becomes the ID that CacheExists checks.
                    cacheitem.CacheItemID = Date.Now.Ticks
                    ' One key feeds the timeout, cache expiry and row limit.
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2128)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2128)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(2128)

                    Dim conn = New Connection
                    Dim objCmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable
                    Dim start As Long = Date.Now.Ticks
                    ' SQLParameters builds a new list on each read, so the command below gets its
                    ' own set built from the same stored values.
                    cacheitem.Parameters = cacheitem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()
                        ' A False return becomes an exception so the catch blocks record the
                        ' connection error on the item.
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
                        ' The command's parameters come from the four filter values stored on the
                        ' item.
                        objCmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)
                        da.SelectCommand = objCmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Was the query truncated?
                        If dt.Rows.Count > cacheitem.MaxRows Then
                            ' With MaxRows 500 and 650 rows, the first 500 are kept and IsMaxRows
                            ' is set. With MaxRows 0 or less, the table keeps only its columns.
                            cacheitem.IsMaxRows = True
                            dt = If(cacheitem.MaxRows <= 0, dt.Clone(), (From n In dt
                                  Take cacheitem.MaxRows).CopyToDataTable)
                        End If

                        ' Add the cache item successfully
                        cacheitem.MasterData = dt
                        ' Reached only after a complete fill, so a failed read never enters the
                        ' cache.
                        CacheItemList.Add(cacheitem)
                        cacheitem.Finalise(webUserName, start)

                    Catch ex As SqlException
                        ' SqlException is caught ahead of Exception. Finalise receives it in a
                        ' different argument position.
                        cacheitem.Finalise(webUserName, start, , , ex)
                    Catch ex As Exception
                        cacheitem.Finalise(webUserName, start, , ex)
                    Finally
                        ' Runs whatever the outcome, closing the connection and disposing the
                        ' connection and the adapter.
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failure returns the unfiltered item with Success False, skipping the
                    ' max-rows handler and ApplyLinq.
                    If cacheitem.Success = False Then Return cacheitem

                End If

                ' Also raised on cache hits, because IsMaxRows stays on the cached item.
                If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitem)

                ' The caller gets what ApplyLinq builds from the cached or new item for these same
                ' four arguments.
                Return cacheitem.ApplyLinq(ClientID, ContactID, IsActive, SupplierID)

            Finally
                ' Runs on every exit path, including cache hits and failures.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Saves one contact. A Nothing ContactID adds a new contact; the procedure hands the saved
        ''' ID back in ReturnValue.
        ''' </summary>
        Public Function Save(ClientID As Integer?, ContactID As Integer?, Department As String, EmailAddress As String, FaxNo As String, FirstName As String, HomePhone As String, IsActive As Boolean, IsInstallationContact As Boolean, IsInvoiceContact As Boolean, IsKeyContact As Boolean, IsSalesContact As Boolean, IsTechnicalContact As Boolean, LastName As String, MobilePhone As String, Notes As String, OfficePhone As String, Position As String, SupplierID As Integer?, TitleID As Integer?) As ProcResult

            ' Each value is added through ParameterHelper.CreateParameter with its SQL type and
            ' direction, in the order the arguments are declared.
            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                params.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                ' Must stay InputOutput, because the check after ExecuteNonQuery reads this
                ' parameter's value as written by the procedure.
                params.Add(ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.InputOutput, ContactID))
                params.Add(ParameterHelper.CreateParameter("Department", SqlDbType.VarChar, ParameterDirection.Input, Department))
                params.Add(ParameterHelper.CreateParameter("EmailAddress", SqlDbType.VarChar, ParameterDirection.Input, EmailAddress))
                params.Add(ParameterHelper.CreateParameter("FaxNo", SqlDbType.VarChar, ParameterDirection.Input, FaxNo))
                params.Add(ParameterHelper.CreateParameter("FirstName", SqlDbType.VarChar, ParameterDirection.Input, FirstName))
                params.Add(ParameterHelper.CreateParameter("HomePhone", SqlDbType.VarChar, ParameterDirection.Input, HomePhone))
                params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
                params.Add(ParameterHelper.CreateParameter("IsInstallationContact", SqlDbType.Bit, ParameterDirection.Input, IsInstallationContact))
                params.Add(ParameterHelper.CreateParameter("IsInvoiceContact", SqlDbType.Bit, ParameterDirection.Input, IsInvoiceContact))
                params.Add(ParameterHelper.CreateParameter("IsKeyContact", SqlDbType.Bit, ParameterDirection.Input, IsKeyContact))
                params.Add(ParameterHelper.CreateParameter("IsSalesContact", SqlDbType.Bit, ParameterDirection.Input, IsSalesContact))
                params.Add(ParameterHelper.CreateParameter("IsTechnicalContact", SqlDbType.Bit, ParameterDirection.Input, IsTechnicalContact))
                params.Add(ParameterHelper.CreateParameter("LastName", SqlDbType.VarChar, ParameterDirection.Input, LastName))
                params.Add(ParameterHelper.CreateParameter("MobilePhone", SqlDbType.VarChar, ParameterDirection.Input, MobilePhone))
                params.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
                params.Add(ParameterHelper.CreateParameter("OfficePhone", SqlDbType.VarChar, ParameterDirection.Input, OfficePhone))
                params.Add(ParameterHelper.CreateParameter("Position", SqlDbType.VarChar, ParameterDirection.Input, Position))
                params.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                params.Add(ParameterHelper.CreateParameter("TitleID", SqlDbType.Int, ParameterDirection.Input, TitleID))
                ' Carries the procedure name, parameters and the SAVE type. Finalise records the
                ' outcome on it.
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_SaveContact",
                    .RootName = "Contact",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' Shown here and hidden in the outer Finally, so the hourglass also clears when
                ' the save fails.
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                Dim start As Long = Date.Now.Ticks

                Try

                    ' A failed open is raised as an exception so Finalise records it like any
                    ' other error.
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' The timeout comes from a different key than the one Get uses.
                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2130),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    ' No result set is read. The only output used is the ContactID parameter.
                    objCmd.ExecuteNonQuery()

                    ' The procedure hands the saved ID back through the same parameter
                    If objCmd.Parameters("@ContactID").Value Is DBNull.Value Then
                        ' A null output is treated as a failure: the exception is caught below and
                        ' Finalise records it on the result.
                        Throw New Exception("No value was returned for ContactID")
                    Else
                        ' The lookup by "@ContactID" depends on the name CreateParameter gives the
                        ' parameter. An unknown name makes the collection throw, and that is
                        ' caught as a general Exception.
                        procResult.ReturnValue = DirectCast(objCmd.Parameters("@ContactID").Value, Integer?)
                    End If

                    ' Reached only when an ID came back.
                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    ' SqlException is caught ahead of Exception and passed to Finalise in a
                    ' different argument slot.
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Runs in Finally, so related caches are cleared even when the save failed,
                    ' and before the connection is closed.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                ' Errors raised during the database call reach the caller through this ProcResult,
                ' not as exceptions.
                Return procResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Deletes one contact. Nothing is read back: success means the procedure raised no error.
        ''' </summary>
        Public Function Delete(ContactID As Integer?) As ProcResult

            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                ' A plain Input parameter. Unlike Save, no ID is read back from it.
                params.Add(ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_DeleteContact",
                    .RootName = "Contact",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.DELETE
                }

                ' Shown here and hidden in the outer Finally, so the hourglass clears on every
                ' outcome.
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                Dim start As Long = Date.Now.Ticks

                Try

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' This timeout key also differs from those used by Get and Save.
                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2127),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    objCmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    ' SqlException is caught ahead of Exception and passed to Finalise in a
                    ' different argument slot.
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Runs in Finally, so delete-related caches are cleared whether or not the
                    ' delete succeeded, and before the connection closes.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                ' Runs on every exit path of Delete.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
