' Data access for sales order lines. The API class reads one line through the stored procedure
' usp_GetSalesOrderLine and keeps each loaded result as a CacheItem with an expiry time; it writes
' and removes lines through the save and delete procedures. A read first drops expired entries,
' then reuses a cached entry for the same SalesOrderLineID, and queries the database only when
' none matches. After each save or delete attempt, whether it succeeded or not, CacheExpiry
' empties this cache and the caches of related data sets on APSV.DataLayer, so later reads reload.
' Connection and SQL errors are not thrown to the caller; Finalise records them on the returned
' result.
Imports System.Data
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.SalesOrderLine

    Public Class API

        ''' <summary>
        ''' Supplies server, database, user name and password for the new connection that every Get
        ''' miss, Save and Delete opens.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Holds the loaded results. Get prunes it and appends to it, and CacheExpiry empties it
        ''' through APSV.DataLayer.SalesOrderLine.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrderLine"

        ''' <summary>
        ''' Returns True only when exactly one entry has this CacheItemID, so zero or several
        ''' matches give False. The ids are the Now.Ticks values stamped at load time, not
        ''' SalesOrderLineID values.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim x = CacheItemList.Where(
                    Function(item)
                        Return item.CacheItemID = id
                    End Function)

                Return x.Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a cached or freshly loaded CacheItem for the given id. On failure it returns the
        ''' uncached item with its error recorded by Finalise.
        ''' </summary>
        Public Function [Get](
                         Optional SalesOrderLineID As Integer? = Nothing
                         ) As CacheItem
            Dim cacheEntry As CacheItem
            ' Stands as the result on a cache miss. It carries the requested id, so its
            ' SQLParameters send that id to the procedure.
            Dim result As CacheItem = New CacheItem(SalesOrderLineID)
            result.ProcName = "usp_GetSalesOrderLine"
            result.RootName = "SalesOrderLine"
            result.RootDisplayName = "SalesOrderLine"
            Dim webUserName As String = Nothing
            ' Each Get, Save and Delete stamps this activity time before doing any work.
            APSV.LastActivityDateTime = Now

            Try

                ' Expired entries are removed by cycling the queue once. Each pass takes the front
                ' entry and re-adds it at the back only if it is unexpired. Example: with three
                ' entries where the second has expired, three passes leave the first and third in
                ' their original order.
                For i As Integer = 1 To CacheItemList.Count
                    If CacheItemList.TryTake(cacheEntry) AndAlso cacheEntry.ExpiryDateTime > Now Then CacheItemList.Add(cacheEntry)
                Next

                ' With the newest expiry first, the first entry that GeneralHelpers.ExactMatch
                ' pairs with the requested id wins. Both branches take that entry, so IsMaxRows
                ' does not change which one is chosen.
                For Each cacheEntry In CacheItemList _
                            .OrderByDescending(Function(item) item.ExpiryDateTime)
                    If cacheEntry.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cacheEntry.SalesOrderLineID, SalesOrderLineID) Then
                            result = cacheEntry
                            Exit For
                        End If
                    Else
                        If Not GeneralHelpers.ExactMatch(cacheEntry.SalesOrderLineID, SalesOrderLineID) Then Continue For
                        result = cacheEntry
                        Exit For
                    End If
                Next

                'No data, or old data, open a connection and load from the database  
                If result.MasterData Is Nothing Then
                    ' The tick count becomes this entry's CacheItemID, which CacheExists looks up.
                    result.CacheItemID = Now.Ticks
                    ' Timeout, expiry minutes and the row cap all come from the data layer
                    ' settings for key 2159.
                    result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2159)
                    result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2159)
                    result.MaxRows = APSV.DataLayer.GetMaxRows(2159)
                    Dim cn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim start = Now.Ticks
                    ' Each read of SQLParameters builds new SqlParameter objects. The command at
                    ' the AddRange below therefore gets its own set, because a parameter can
                    ' belong to only one command's collection at a time.
                    result.Parameters = result.SQLParameters

                    Try 'execute the query
                        ' The hourglass is shown only on this database path. The outer Finally
                        ' hides it on every return, cache hits included.
                        APSV.ShowDALHourGlass?.Invoke()

                        ' A failed open becomes an exception carrying the connection's error text,
                        ' so it is reported through the generic catch below.
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) _
                        Then Throw New Exception(cn.ConnectionError)

                        cmd = New SqlCommand With {
                            .Connection = cn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = result.QueryTimeout,
                            .CommandText = result.ProcName}

                        cmd.Parameters.AddRange(result.SQLParameters.ToArray)
                        da.SelectCommand = cmd
                        ' BeginLoadData suspends notifications, index upkeep and constraint checks
                        ' while Fill adds rows, and EndLoadData restores them.
                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()
                        Dim nRows = dt.Rows.Count
                        ' Example: with MaxRows 500 and 650 rows returned, the first 500 are kept
                        ' and IsMaxRows is set. If MaxRows is zero or less, an empty table with the
                        ' same columns is kept.
                        If nRows > result.MaxRows Then
                            result.IsMaxRows = True
                            dt = If(result.MaxRows <= 0, dt.Clone(), dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable)
                        End If

                        result.MasterData = dt
                        ' Only this success path adds the item to the cache, and it does so before
                        ' Finalise runs.
                        CacheItemList.Add(result)
                        result.Finalise(webUserName, start, Nothing, Nothing, Nothing, False)

                    Catch sqlEx As SqlException
                        ' Failures are caught rather than rethrown. The item is not cached, so the
                        ' next Get with the same id queries the database again.
                        result.Finalise(webUserName, start, Nothing, Nothing, sqlEx, False)
                    Catch ex As Exception
                        result.Finalise(webUserName, start, Nothing, ex, Nothing, False)
                    Finally
                        cn?.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' A failed load returns at once, so the max-rows handler below is not invoked.
                    If Not result.Success Then Return result 'Return empty result and the Error

                End If

                ' This also fires for a cache hit whose stored data was truncated when it was
                ' loaded.
                If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)
                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Sends every value to usp_SaveSalesOrderLine and returns a ProcResult. On success,
        ''' ReturnValue holds the SalesOrderLineID that the procedure writes back.
        ''' </summary>
        Public Function Save(
                    ByVal CustomerLinePrice As Decimal?,
                    ByVal CustomerUnitPrice As Decimal?,
                    ByVal DeliveryOptionID As Integer?,
                    ByVal MachineID As Integer?,
                    ByVal OrderTypeID As Integer?,
                    ByVal PartID As Integer?,
                    ByVal Quantity As Integer?,
                    ByVal SalesOrderID As Integer?,
                    ByVal SalesOrderLineID As Integer?,
                    ByVal SupplierID As Integer?,
                    ByVal SupplierLinePrice As Decimal?,
                    ByVal SupplierUnitPrice As Decimal?) As ProcResult

            Dim procParams As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Now

            Try
                procParams.Add(ParameterHelper.CreateParameter("CustomerLinePrice", SqlDbType.Money, ParameterDirection.Input, CustomerLinePrice))
                procParams.Add(ParameterHelper.CreateParameter("CustomerUnitPrice", SqlDbType.Money, ParameterDirection.Input, CustomerUnitPrice))
                procParams.Add(ParameterHelper.CreateParameter("DeliveryOptionID", SqlDbType.Int, ParameterDirection.Input, DeliveryOptionID))
                procParams.Add(ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
                procParams.Add(ParameterHelper.CreateParameter("OrderTypeID", SqlDbType.Int, ParameterDirection.Input, OrderTypeID))
                procParams.Add(ParameterHelper.CreateParameter("PartID", SqlDbType.Int, ParameterDirection.Input, PartID))
                procParams.Add(ParameterHelper.CreateParameter("Quantity", SqlDbType.Int, ParameterDirection.Input, Quantity))
                procParams.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
                ' This is the only InputOutput parameter. The caller's id goes in, and the
                ' procedure's id comes back in the same parameter.
                procParams.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderLineID))
                procParams.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
                procParams.Add(ParameterHelper.CreateParameter("SupplierLinePrice", SqlDbType.Money, ParameterDirection.Input, SupplierLinePrice))
                procParams.Add(ParameterHelper.CreateParameter("SupplierUnitPrice", SqlDbType.Money, ParameterDirection.Input, SupplierUnitPrice))

                Dim result As New ProcResult With {
                    .ProcName = "usp_SaveSalesOrderLine",
                    .RootName = "SalesOrderLine",
                    .Parameters = procParams,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' An exception while building the parameters above propagates to the caller, and
                ' the outer Finally still hides the hourglass.
                APSV.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim start = Now.Ticks

                Try
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) _
                    Then Throw New Exception(cn.ConnectionError)

                    ' Save reads its timeout from setting key 2164. Get uses 2159 and Delete uses
                    ' 2162.
                    cmd = New SqlCommand With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2164),
                        .CommandText = result.ProcName}

                    cmd.Parameters.AddRange(procParams.ToArray)
                    cmd.ExecuteNonQuery()
                    ' The lookup uses the name with a leading @. A DBNull output becomes an
                    ' exception, which the generic catch records as a failed save.
                    If cmd.Parameters("@SalesOrderLineID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SalesOrderLineID")
                    ' ReturnValue is set only after the null check, so a failed save leaves it
                    ' unset.
                    result.ReturnValue = CType(cmd.Parameters("@SalesOrderLineID").Value, Integer?)

                    result.Finalise(webUserName, start, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    result.Finalise(webUserName, start, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    result.Finalise(webUserName, start, Nothing, ex, Nothing, False)
                Finally
                    ' Related caches are cleared whether the save succeeded or failed, once the
                    ' inner Try has been entered.
                    CacheExpiry.ExpireSaveRelatedCache()
                    cn?.CloseConn()
                    cn.Dispose()
                End Try
                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Runs usp_DeleteSalesOrderLine for one id and reports the outcome through the returned
        ''' ProcResult. There is no output parameter and no ReturnValue.
        ''' </summary>
        Public Function Delete(SalesOrderLineID As Integer?
        ) As ProcResult
            Dim procParams As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Now

            Try
                procParams.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))

                Dim result As New ProcResult With {
                    .ProcName = "usp_DeleteSalesOrderLine",
                    .RootName = "SalesOrderLine",
                    .Parameters = procParams,
                    .ProcType = Enums.ProcType.DELETE
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim start = Now.Ticks

                Try
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) _
                    Then Throw New Exception(cn.ConnectionError)

                    cmd = New SqlCommand With {
                        .Connection = cn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2162),
                        .CommandText = result.ProcName}

                    cmd.Parameters.AddRange(procParams.ToArray)
                    cmd.ExecuteNonQuery()
                    result.Finalise(webUserName, start, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException
                    result.Finalise(webUserName, start, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    result.Finalise(webUserName, start, Nothing, ex, Nothing, False)
                Finally
                    ' As with Save, related caches are emptied even when the delete failed.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    cn?.CloseConn()
                    cn.Dispose()
                End Try
                Return result

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Both subs clear the same fourteen caches, including this file's own SalesOrderLine cache and
    ''' those for machines, parts, sales orders and the other sales order line lists.
    ''' </summary>
    Public Class CacheExpiry
        Public Shared Sub ExpireSaveRelatedCache()
            APSV.DataLayer.Machine.CacheItemList.Clear()
            APSV.DataLayer.Machine_List.CacheItemList.Clear()
            APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.Part_List.CacheItemList.Clear()
            APSV.DataLayer.Part_Search.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
            APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
        End Sub
        Public Shared Sub ExpireDeleteRelatedCache()
            APSV.DataLayer.Machine.CacheItemList.Clear()
            APSV.DataLayer.Machine_List.CacheItemList.Clear()
            APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.Part_List.CacheItemList.Clear()
            APSV.DataLayer.Part_Search.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
            APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Cache entry for one SalesOrderLineID. The base Framework.CacheItem supplies the expiry,
    ''' data, max-row and result fields used by Get.
    ''' </summary>
    Public Class CacheItem
        Inherits Framework.CacheItem
        Public Property SalesOrderLineID As Integer?

        ''' <summary>
        ''' Each read builds a new list with one new SalesOrderLineID input parameter. A Nothing id
        ''' is passed to CreateParameter unchanged.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.Add(ParameterHelper.CreateParameter("SalesOrderLineID", SqlDbType.Int, ParameterDirection.Input, SalesOrderLineID))
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Copies the parameters from a fresh SQLParameters read into another new list, so its
        ''' objects are not the ones held in Parameters.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim params As New List(Of SqlParameter)
                params.AddRange(SQLParameters)
                Return params
            End Get
        End Property

        ''' <summary>
        ''' Leaves SalesOrderLineID as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(SalesOrderLineID As Integer?)
            Me.SalesOrderLineID = SalesOrderLineID
        End Sub

    End Class

    ''' <summary>
    ''' Upper-case column name strings for sales order line data. They include CLIENTID,
    ''' ISCONFIRMEDORDER and MACHINEMODELID, which are not among Save's parameters.
    ''' </summary>
    Public Module Fields
        Public CLIENTID As String = "CLIENTID"
        Public CUSTOMERLINEPRICE As String = "CUSTOMERLINEPRICE"
        Public CUSTOMERUNITPRICE As String = "CUSTOMERUNITPRICE"
        Public DELIVERYOPTIONID As String = "DELIVERYOPTIONID"
        Public ISCONFIRMEDORDER As String = "ISCONFIRMEDORDER"
        Public MACHINEID As String = "MACHINEID"
        Public MACHINEMODELID As String = "MACHINEMODELID"
        Public ORDERTYPEID As String = "ORDERTYPEID"
        Public PARTID As String = "PARTID"
        Public QUANTITY As String = "QUANTITY"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERLINEID As String = "SALESORDERLINEID"
        Public SUPPLIERID As String = "SUPPLIERID"
        Public SUPPLIERLINEPRICE As String = "SUPPLIERLINEPRICE"
        Public SUPPLIERUNITPRICE As String = "SUPPLIERUNITPRICE"
    End Module

End Namespace
