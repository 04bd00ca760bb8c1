' Reads machine records through a stored procedure with an in-memory cache kept on each instance,
' and saves machine records through a second stored procedure. Get first drops expired entries
' from the shared BlockingCollection and then looks for a cached item with a matching MachineID.
' Only on a miss does it open a connection, fill a DataTable, cut it to the configured row limit
' and add the item to the cache. Save sends every field as a parameter and reads MachineID back
' from the InputOutput parameter. Both methods stamp the activity time and hide the hourglass in
' an outer Finally, so hiding runs on every return path, even on a cache hit where it was never
' shown.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Machine
Partial Public Class API

#Region " Properties "

    ''' <summary>
    ''' Provides access to the cached data
    ''' </summary>
    Friend Overloads Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

    ''' <summary>
    ''' Provides access to the name of the cache
    ''' </summary>
    Friend Overloads Property CacheName As String = "Machine"

#End Region

#Region " Methods "

    ''' <summary>
    ''' Provides search-based access to the cached data
    ''' </summary>
    Default Public Overloads ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries this ID, so zero matches and
            ' duplicates both give False; IDs come from DateTime.Now.Ticks when an item is loaded.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' The new item holds the procedure details for a miss; a cache hit replaces it entirely with
    ''' the cached item.
    ''' </summary>
    Public Function [Get](Optional MachineID As Integer? = Nothing) As CacheItem
        Dim result As New CacheItem(MachineID)
        result.ProcName = "usp_GetMachine"
        result.RootName = "Machine"
        result.RootDisplayName = "Machine"
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now
        Try
            ' Runs Count times, using the count at the start of the loop. Each pass takes one item
            ' and puts it back at the end only if it has not expired, so expired entries are
            ' dropped just by not being re-added.
            For i As Integer = 1 To CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
            Next

            ' Newest expiry comes first, so when several cached items match, the most recently
            ' loaded one wins. Truncated results are matched the same way as complete ones, so
            ' they are served from cache too.
            For Each cachedItem As CacheItem In (From item In CacheItemList Order By item.ExpiryDateTime Descending)
                If cachedItem.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(cachedItem.MachineID, MachineID) Then
                        result = cachedItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(cachedItem.MachineID, MachineID) Then
                        result = cachedItem
                        Exit For
                    End If
                End If
            Next

            ' Every cached item had MasterData set before it was added, so a hit never reaches
            ' this branch and only a miss queries the database.
            If result.MasterData Is Nothing Then
                result.CacheItemID = DateTime.Now.Ticks
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2134)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2134)
                result.MaxRows = APSV.DataLayer.GetMaxRows(2134)
                Dim connection As New Connection
                Dim command As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim table As New DataTable
                ' Captured before the connection opens, so the start passed to Finalise covers the
                ' connection, the fill and any failure.
                Dim startTicks As Long = DateTime.Now.Ticks
                result.Parameters = result.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an ordinary exception, which the general handler below
                    ' passes to Finalise instead of letting it leave Get.
                    If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
                    command = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}
                    command.Parameters.AddRange(result.SQLParameters.ToArray())
                    adapter.SelectCommand = command
                    ' Suspends notifications, index upkeep and constraint checks while Fill adds
                    ' many rows, then restores them once all rows are in.
                    table.BeginLoadData()
                    adapter.Fill(table)
                    table.EndLoadData()
                    ' With MaxRows 500 and 620 rows returned, the first 500 are kept and IsMaxRows
                    ' is set. If MaxRows is Nothing, the comparison is not True, so nothing is
                    ' cut. If MaxRows is 0, an empty table with the same columns is kept.
                    If table.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        ' Clone keeps the columns with no rows; it is needed because
                        ' CopyToDataTable throws on an empty sequence, which Take(0) would
                        ' produce.
                        table = If(result.MaxRows.Value <= 0, table.Clone(), table.AsEnumerable().Take(result.MaxRows.Value).CopyToDataTable())
                    End If
                    result.MasterData = table
                    ' The item is cached only after a successful fill, so failed loads are never
                    ' stored and retried queries are not blocked.
                    CacheItemList.Add(result)
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
                Catch ex As SqlException
                    ' SQL errors and other errors go into different Finalise arguments, so the
                    ' result can tell the two kinds apart.
                    result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    If connection IsNot Nothing Then connection.CloseConn()
                    connection.Dispose()
                    adapter.Dispose()
                End Try
                ' A failed load returns here, before the max-rows handler, so that handler only
                ' ever sees items that have data.
                If Not result.Success Then Return result
            End If

            ' Also fires on cache hits, because a cached truncated item keeps IsMaxRows set.
            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' MachineID goes in as InputOutput, and the value the procedure writes back becomes
    ''' ReturnValue.
    ''' </summary>
    Public Function Save(DefaultEngineerUID As Integer?, DeliveryOptionID As Integer?, InstallationPack As String, InstallationPackSentDate As Date?, MachineControlSystemID As Integer?, MachineCustomerPrice As Decimal?, MachineDiscountPercent As Decimal?, MachineID As Integer?, MachineModelID As Integer?, MachineSupplierPrice As Decimal?, MazakPO As String, SalesOrderID As Integer?, SaleTypeID As Integer?, SerialNo As String, SpecificationDetails As String, SupplierID As Integer?, WarrantyEndDate As Date?, WarrantyPeriod As Integer?, WarrantyStartDate As Date?) As ProcResult
        Dim result As ProcResult
        Dim parameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now
        Try
            parameters.Add(ParameterHelper.CreateParameter("DefaultEngineerUID", SqlDbType.Int, ParameterDirection.Input, DefaultEngineerUID))
            parameters.Add(ParameterHelper.CreateParameter("DeliveryOptionID", SqlDbType.Int, ParameterDirection.Input, DeliveryOptionID))
            parameters.Add(ParameterHelper.CreateParameter("InstallationPack", SqlDbType.VarChar, ParameterDirection.Input, InstallationPack))
            parameters.Add(ParameterHelper.CreateParameter("InstallationPackSentDate", SqlDbType.Date, ParameterDirection.Input, InstallationPackSentDate))
            parameters.Add(ParameterHelper.CreateParameter("MachineControlSystemID", SqlDbType.Int, ParameterDirection.Input, MachineControlSystemID))
            parameters.Add(ParameterHelper.CreateParameter("MachineCustomerPrice", SqlDbType.Money, ParameterDirection.Input, MachineCustomerPrice))
            parameters.Add(ParameterHelper.CreateParameter("MachineDiscountPercent", SqlDbType.Decimal, ParameterDirection.Input, MachineDiscountPercent))
            ' The only InputOutput parameter; after execution it is read back by the name
            ' "@MachineID", which must match the name this parameter is given.
            parameters.Add(ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.InputOutput, MachineID))
            parameters.Add(ParameterHelper.CreateParameter("MachineModelID", SqlDbType.Int, ParameterDirection.Input, MachineModelID))
            parameters.Add(ParameterHelper.CreateParameter("MachineSupplierPrice", SqlDbType.Money, ParameterDirection.Input, MachineSupplierPrice))
            parameters.Add(ParameterHelper.CreateParameter("MazakPO", SqlDbType.VarChar, ParameterDirection.Input, MazakPO))
            parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            parameters.Add(ParameterHelper.CreateParameter("SaleTypeID", SqlDbType.Int, ParameterDirection.Input, SaleTypeID))
            parameters.Add(ParameterHelper.CreateParameter("SerialNo", SqlDbType.VarChar, ParameterDirection.Input, SerialNo))
            parameters.Add(ParameterHelper.CreateParameter("SpecificationDetails", SqlDbType.VarChar, ParameterDirection.Input, SpecificationDetails))
            parameters.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
            parameters.Add(ParameterHelper.CreateParameter("WarrantyEndDate", SqlDbType.Date, ParameterDirection.Input, WarrantyEndDate))
            parameters.Add(ParameterHelper.CreateParameter("WarrantyPeriod", SqlDbType.Int, ParameterDirection.Input, WarrantyPeriod))
            parameters.Add(ParameterHelper.CreateParameter("WarrantyStartDate", SqlDbType.Date, ParameterDirection.Input, WarrantyStartDate))
            ' Parameters are built before the inner Try, so an exception raised while building
            ' them leaves Save uncaught, with only the hourglass Finally running.
            result = New ProcResult With {.ProcName = "usp_SaveMachine", .RootName = "Machine", .Parameters = parameters, .ProcType = Enums.ProcType.SAVE}
            APSV.ShowDALHourGlass?.Invoke()
            Dim connection As New Connection
            Dim command As SqlCommand
            Dim startTicks As Long = DateTime.Now.Ticks
            Try
                If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
                ' The timeout is looked up on every save rather than stored on the result, as Get
                ' does.
                command = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2136), .CommandText = result.ProcName}
                command.Parameters.AddRange(parameters.ToArray())
                command.ExecuteNonQuery()
                ' A procedure that leaves the output unset yields DBNull; raising an exception
                ' here makes the result fail through Finalise instead of succeeding with no ID.
                If command.Parameters("@MachineID").Value Is DBNull.Value Then Throw New Exception("No value was returned for MachineID")
                ' DirectCast to Integer? unboxes the Integer the provider returns; any other type
                ' would throw and be caught below.
                result.ReturnValue = DirectCast(command.Parameters("@MachineID").Value, Integer?)
                result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
            Catch ex As SqlException
                result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
            Finally
                ' Runs after success and failure alike, so related cached data is expired even
                ' when the save did not complete.
                CacheExpiry.ExpireSaveRelatedCache()
                If connection IsNot Nothing Then connection.CloseConn()
                connection.Dispose()
            End Try
            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

#End Region

End Class
End Namespace
