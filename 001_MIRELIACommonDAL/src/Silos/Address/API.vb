Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Linq
Imports MIRELIA.Common.Helpers

Namespace Silos.Address

    ''' <summary>
    ''' Data access for addresses: a cached read through usp_GetAddress, a save through
    ''' usp_SaveAddress, and clearing of the caches that depend on address data.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' CacheExpiry.ExpireSaveRelatedCache also clears this list from outside the class, so an
        ''' item found here can disappear between calls.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Address"

        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is True only when exactly one item has the ID; two items sharing an ID make
                ' it False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached item for the same AddressID when there is one, otherwise queries the
        ''' database. A failed query returns an item with Success False, and that item is never
        ''' cached.
        ''' </summary>
        Public Function [Get](
                              Optional ByVal AddressID? As Integer = Nothing) As CacheItem

            ' Create a cache item
            Dim cacheitem = New CacheItem(AddressID)
            cacheitem.ProcName = "usp_GetAddress"
            cacheitem.RootName = "Address"
            cacheitem.RootDisplayName = "Address"

            ' Set the datetime when this process was last used
            Dim webUserName As String = Nothing
            ' This is stamped before the cache lookup, so cache hits count as activity too.
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Get rid of the stale records from the blocking collection
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                ' Search through the remaining items in the cache for the item you are after
                ' (Get most recent datetime first)

                For Each item In CacheItemList.OrderByDescending(Function(n) n.ExpiryDateTime)

                    ' Items are checked newest expiry first, so the first match is the most
                    ' recently created entry.
                    If item.IsMaxRows Then

                        ' Cache item matches if all non-nothing parameters match
                        If GeneralHelpers.ExactMatch(item.AddressID, AddressID) Then
                            ' Items only join the list after MasterData is set, so a match always
                            ' skips the query below.
                            cacheitem = item
                            Exit For
                        End If

                    Else

                        ' Cache item matches if all non-nothing parameters match AND
                        ' any parameter not used during creating of data exists either "nothing" or the same value
                        If GeneralHelpers.ExactMatch(item.AddressID, AddressID) Then
                            cacheitem = item
                            Exit For
                        End If

                    End If

                Next

                ' Do we need to create this cache item?
                If cacheitem.MasterData Is Nothing Then

                    ' Create the cache item
                    cacheitem.CacheItemID = Date.Now.Ticks
                    ' The same key, 2309, supplies the timeout, the expiry minutes and the row cap
                    ' for this procedure.
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2309)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2309)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(2309)

                    ' Create the SQL Connection and Adaptor
                    Dim conn = New Connection

                    ' Create the SQL Command and SELECT statement
                    Dim objCmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable

                    ' Log the call (if required)
                    Dim start As Long = Date.Now.Ticks
                    ' Parameters is set before the Try, so the item carries them even when the
                    ' query fails.
                    cacheitem.Parameters = cacheitem.SQLParameters

                    Try

                        ' Open the connection
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A False return is turned into an exception, so the general Catch records
                        ' the connection error through Finalise.
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        ' Define the Command and Parameters
                        objCmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheitem.QueryTimeout,
                            .CommandText = cacheitem.ProcName
                        }

                        ' SQLParameters builds a new list on every read, so this command gets its
                        ' own parameter objects.
                        objCmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)    ' get the parameters from the base class
                        da.SelectCommand = objCmd

                        ' Setup the Data Adaptor
                        dt.BeginLoadData()
                        ' Filling between BeginLoadData and EndLoadData defers constraint and
                        ' index checks until the load ends.
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Was the query truncated?
                        If dt.Rows.Count > cacheitem.MaxRows Then
                            ' With MaxRows 500 and 520 rows returned, the first 500 are kept and
                            ' the item is flagged. Exactly 500 rows is not flagged.
                            cacheitem.IsMaxRows = True
                            dt = If(cacheitem.MaxRows <= 0, dt.Clone(), (From n In dt
                                  Take cacheitem.MaxRows).CopyToDataTable)
                        End If

                        ' Add the cache item successfully
                        cacheitem.MasterData = dt
                        ' The item is added only after MasterData is set and only on success,
                        ' which keeps the MasterData check above reliable.
                        CacheItemList.Add(cacheitem)
                        cacheitem.Finalise(webUserName, start)

                    Catch ex As SqlException
                        ' A SqlException goes in its own Finalise argument, separate from other
                        ' exceptions.
                        cacheitem.Finalise(webUserName, start, ,, ex)
                    Catch ex As Exception
                        cacheitem.Finalise(webUserName, start,, ex)
                    Finally
                        ' Close the connection
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    ' Do we not have a valid cache item ???
                    If cacheitem.Success = False Then Return cacheitem

                End If

                ' Is the cache item a maxrows cache item (either created just now - or already existing) ?
                If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitem)

                ' A cache hit returns the same object held in the list, so any change a caller
                ' makes to it alters the cached data.
                Return cacheitem

            Finally
                ' This runs on every exit, including cache hits where the hourglass was never
                ' shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Saves one address. AddressID goes in as given, and the procedure hands the saved ID back
        ''' through the same parameter.
        ''' </summary>
        Public Function Save(
                             Address1 As String,
                             Address2 As String,
                             Address3 As String,
                             ByVal AddressID As Integer?,
                             Country As String,
                             County As String,
                             Postcode As String,
                             Town As String) As ProcResult

            ' Define the Parameters for the Process
            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            ' Set the datetime when this process was last used
            APSV.LastActivityDateTime = Date.Now

            Try

                params.Add(ParameterHelper.CreateParameter("Address1", SqlDbType.VarChar, , Address1))
                params.Add(ParameterHelper.CreateParameter("Address2", SqlDbType.VarChar, , Address2))
                params.Add(ParameterHelper.CreateParameter("Address3", SqlDbType.VarChar, , Address3))
                ' InputOutput is what lets the procedure return the ID in this parameter.
                params.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, ParameterDirection.InputOutput, AddressID))
                params.Add(ParameterHelper.CreateParameter("Country", SqlDbType.VarChar, , Country))
                params.Add(ParameterHelper.CreateParameter("County", SqlDbType.VarChar, , County))
                params.Add(ParameterHelper.CreateParameter("Postcode", SqlDbType.VarChar, , Postcode))
                params.Add(ParameterHelper.CreateParameter("Town", SqlDbType.VarChar, , Town))

                ' Create the save command
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_SaveAddress",
                    .RootName = "Address",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' Create the SQL Connection
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand
                Dim start As Long = Date.Now.Ticks

                Try

                    ' Open the connection
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' Define the Command and Parameters
                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2310),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    ' Run the Command
                    objCmd.ExecuteNonQuery()

                    ' Check the return value returned as either a number or nothing and throw if something else
                    If objCmd.Parameters("@AddressID").Value Is DBNull.Value Then
                        ' A missing ID is treated as a failure, so ReturnValue is never left empty
                        ' on success.
                        Throw New Exception("No value was returned for AddressID")
                    Else
                        procResult.ReturnValue = DirectCast(objCmd.Parameters("@AddressID").Value, Integer?)
                    End If

                    ' No ERROR - so return a new updated value (if we were using one) or mark as complete
                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, start, ,, ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start,, ex)
                Finally
                    ' Dependent caches are cleared in Finally, so they are dropped even when the
                    ' save fails.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                ' Return the process result object which will contain the new id
                Return procResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace
