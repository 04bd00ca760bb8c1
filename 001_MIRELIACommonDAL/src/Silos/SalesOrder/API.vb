' Caches and fetches sales order data from SQL Server stored procedures, and saves orders through
' another procedure. API.Get first drops expired entries from its BlockingCollection cache. It
' then reuses a cached CacheItem whose SalesOrderID matches, or else runs usp_GetSalesOrder, caps
' the rows at MaxRows and caches the result. API.Save passes every order field to
' usp_SaveSalesOrder and returns the SalesOrderID that the procedure writes back. After every
' save, whether it worked or not, CacheExpiry.ExpireSaveRelatedCache empties the cache lists of
' many APSV.DataLayer silos, including APSV.DataLayer.SalesOrder, so later reads go back to the
' database.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.SalesOrder
    Public Class API
        ''' <summary>
        ''' Server, database and login used for every connection this instance opens, in both Get
        ''' and Save.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Per-instance result cache. Get prunes it, reads it and adds to it, and
        ''' ExpireSaveRelatedCache clears it. A BlockingCollection is used so entries can be taken
        ''' and re-added while pruning.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrder"
        ''' <summary>
        ''' Default property, so a caller can write api(id). It is True only when exactly one cached
        ''' entry has that CacheItemID; no match, or two or more matches, both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Returns a cached or freshly queried CacheItem for one sales order. A Nothing
        ''' SalesOrderID is passed to the procedure as the key. On a database failure the item is
        ''' returned early, as Finalise left it, and is not cached.
        ''' </summary>
        Public Function [Get](Optional SalesOrderID As Integer? = Nothing) As CacheItem
            ' Starts as the candidate result. If a cached match is found below, it is replaced and
            ' these name settings are discarded.
            Dim response As New CacheItem(SalesOrderID)
            response.ProcName = "usp_GetSalesOrder"
            response.RootName = "SalesOrder"
            response.RootDisplayName = "SalesOrder"
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                ' Expiry sweep. The Count is read once, so each entry present at the start is
                ' taken once. For example, with 3 entries of which 1 has expired, 3 takes happen
                ' and only the 2 live ones are added back.
                For i As Integer = 1 To Me.CacheItemList.Count
                    Dim takenItem As CacheItem = Nothing
                    If Me.CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then Me.CacheItemList.Add(takenItem)
                Next
                ' Newest expiry first, so when several live entries hold the same SalesOrderID the
                ' most recently cached one wins. Both branches match on SalesOrderID alone.
                For Each existingItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                    If existingItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(existingItem.SalesOrderID, SalesOrderID) Then
                            response = existingItem
                            Exit For
                        End If
                    Else
                        If GeneralHelpers.ExactMatch(existingItem.SalesOrderID, SalesOrderID) Then
                            response = existingItem
                            Exit For
                        End If
                    End If
                Next

                ' A Nothing MasterData means no cached match was found, because a cached entry
                ' always has MasterData set before it is added.
                If response.MasterData Is Nothing Then
                    ' Tick-based ID that CacheExists looks up. Two calls in the same tick would
                    ' share an ID, and CacheExists would then return False.
                    response.CacheItemID = Date.Now.Ticks
                    response.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2168)
                    response.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2168)
                    response.MaxRows = APSV.DataLayer.GetMaxRows(2168)
                    Dim cn As New Connection
                    Dim cmd As SqlCommand
                    Dim da As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim timerStart As Long = Date.Now.Ticks
                    ' SQLParameters builds a new list on every read. This list is kept for
                    ' reporting, and the one added to the command below is a separate set, since a
                    ' SqlParameter can belong to only one command's collection.
                    response.Parameters = response.SQLParameters
                    Try
                        ' Shown only when the database is actually queried. The outer Finally
                        ' hides it on every path, cache hits included.
                        APSV.ShowDALHourGlass?.Invoke()
                        ' A failed open is turned into an exception, so it goes through the
                        ' general Catch and is recorded by Finalise, not thrown to the caller.
                        If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                            Throw New Exception(cn.ConnectionError)
                        Else
                            cmd = New SqlCommand With {
                               .Connection = cn.Conn,
                               .CommandType = CommandType.StoredProcedure,
                               .CommandTimeout = response.QueryTimeout,
                               .CommandText = response.ProcName
                           }
                            cmd.Parameters.AddRange(response.SQLParameters.ToArray)
                            da.SelectCommand = cmd
                            dt.BeginLoadData()
                            da.Fill(dt)
                            dt.EndLoadData()
                            ' Results are capped at MaxRows. For example, with MaxRows 500 and 620
                            ' rows returned, the first 500 rows are kept and IsMaxRows is set. If
                            ' MaxRows is 0 and any row comes back, an empty table with the same columns
                            ' is kept.
                            If dt.Rows.Count > response.MaxRows Then
                                response.IsMaxRows = True
                                dt = If(response.MaxRows <= 0, dt.Clone(), dt.AsEnumerable.Take(response.MaxRows).CopyToDataTable)
                            End If
                            response.MasterData = dt
                            ' Cached before Finalise runs, and only after a successful fill. A
                            ' failed query never leaves an entry in the cache.
                            Me.CacheItemList.Add(response)
                            response.Finalise(webUserName, timerStart)
                        End If

                    Catch ex As SqlException
                        response.Finalise(webUserName, timerStart, , , ex)
                    Catch ex As Exception
                        response.Finalise(webUserName, timerStart, , ex)
                    Finally
                        ' Runs on success and failure, so the connection and adapter are released
                        ' even when Fill throws.
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        da.Dispose()
                    End Try

                    ' On failure the MaxRows handler is skipped and the caller gets the item
                    ' holding the error recorded by Finalise.
                    If response.Success = False Then
                        Return response
                    End If
                End If

                ' Fires for fresh results and for cache hits whose stored result was truncated, so
                ' the handler can run again for the same cached data.
                If response.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(response)
                End If
                Return response

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Sends all order fields to usp_SaveSalesOrder and returns a ProcResult whose ReturnValue
        ''' is the saved SalesOrderID. Exceptions from building the parameters are not caught here
        ''' and reach the caller, after the hourglass is hidden.
        ''' </summary>
        Public Function Save(ActualDeliveryDate As DateTime?, ActualExchangeReturnDate As DateTime?, CustomerOrderNo As String, DeliveryTotal As Decimal?, InvoicingInstructions As String, IsServiceExchange As Boolean, OrderDateTime As DateTime?, OrderNo As String, OrderTypeID As Integer?, RequestedByContactID As Integer?, SalesOrderID As Integer?, ScheduledDeliveryDate As DateTime?, ScheduledExchangeReturnDate As DateTime?, SpecialInstructions As String, ClientID As Integer?, CancelledByUID As Integer?, CancelledDateTime As DateTime?, ConfirmedByUID As Integer?, ConfirmedDateTime As DateTime?, DiscountPercent As Decimal?, GoodsTotal As Decimal?, LegacyOrderNumber As String, OrderTotal As Decimal?, ProfitTotal As Decimal?, QuotedByUID As Integer?, QuotedDate As DateTime?, RequisitionByUID As Integer?, RequisitionDate As DateTime?, SupplierPriceTotal As Decimal?) As ProcResult


            ' Parameters are named to match the procedure's arguments. CommandType.StoredProcedure
            ' binds them by name, so their order here does not matter.
            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now
            Try
                parameters.Add(ParameterHelper.CreateParameter("ActualDeliveryDate", SqlDbType.Date, ParameterDirection.Input, ActualDeliveryDate))
                parameters.Add(ParameterHelper.CreateParameter("ActualExchangeReturnDate", SqlDbType.Date, ParameterDirection.Input, ActualExchangeReturnDate))
                parameters.Add(ParameterHelper.CreateParameter("CustomerOrderNo", SqlDbType.VarChar, ParameterDirection.Input, CustomerOrderNo))
                parameters.Add(ParameterHelper.CreateParameter("DeliveryTotal", SqlDbType.Money, ParameterDirection.Input, DeliveryTotal))
                parameters.Add(ParameterHelper.CreateParameter("InvoicingInstructions", SqlDbType.VarChar, ParameterDirection.Input, InvoicingInstructions))
                parameters.Add(ParameterHelper.CreateParameter("IsServiceExchange", SqlDbType.Bit, ParameterDirection.Input, IsServiceExchange))
                parameters.Add(ParameterHelper.CreateParameter("OrderDateTime", SqlDbType.DateTime, ParameterDirection.Input, OrderDateTime))
                parameters.Add(ParameterHelper.CreateParameter("OrderNo", SqlDbType.VarChar, ParameterDirection.Input, OrderNo))
                parameters.Add(ParameterHelper.CreateParameter("OrderTypeID", SqlDbType.Int, ParameterDirection.Input, OrderTypeID))
                parameters.Add(ParameterHelper.CreateParameter("RequestedByContactID", SqlDbType.Int, ParameterDirection.Input, RequestedByContactID))
                ' InputOutput, so the procedure can write back the order's ID. For a new order the
                ' caller would pass Nothing and read the new ID from ReturnValue.
                parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))
                parameters.Add(ParameterHelper.CreateParameter("ScheduledDeliveryDate", SqlDbType.Date, ParameterDirection.Input, ScheduledDeliveryDate))
                parameters.Add(ParameterHelper.CreateParameter("ScheduledExchangeReturnDate", SqlDbType.Date, ParameterDirection.Input, ScheduledExchangeReturnDate))
                parameters.Add(ParameterHelper.CreateParameter("SpecialInstructions", SqlDbType.VarChar, ParameterDirection.Input, SpecialInstructions))
                parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
                parameters.Add(ParameterHelper.CreateParameter("CancelledByUID", SqlDbType.Int, ParameterDirection.Input, CancelledByUID))
                parameters.Add(ParameterHelper.CreateParameter("CancelledDateTime", SqlDbType.DateTime, ParameterDirection.Input, CancelledDateTime))
                parameters.Add(ParameterHelper.CreateParameter("ConfirmedByUID", SqlDbType.Int, ParameterDirection.Input, ConfirmedByUID))
                parameters.Add(ParameterHelper.CreateParameter("ConfirmedDateTime", SqlDbType.DateTime, ParameterDirection.Input, ConfirmedDateTime))
                parameters.Add(ParameterHelper.CreateParameter("DiscountPercent", SqlDbType.Decimal, ParameterDirection.Input, DiscountPercent))
                parameters.Add(ParameterHelper.CreateParameter("GoodsTotal", SqlDbType.Money, ParameterDirection.Input, GoodsTotal))
                parameters.Add(ParameterHelper.CreateParameter("LegacyOrderNumber", SqlDbType.VarChar, ParameterDirection.Input, LegacyOrderNumber))
                parameters.Add(ParameterHelper.CreateParameter("OrderTotal", SqlDbType.Money, ParameterDirection.Input, OrderTotal))
                parameters.Add(ParameterHelper.CreateParameter("ProfitTotal", SqlDbType.Money, ParameterDirection.Input, ProfitTotal))
                parameters.Add(ParameterHelper.CreateParameter("QuotedByUID", SqlDbType.Int, ParameterDirection.Input, QuotedByUID))
                parameters.Add(ParameterHelper.CreateParameter("QuotedDate", SqlDbType.Date, ParameterDirection.Input, QuotedDate))
                parameters.Add(ParameterHelper.CreateParameter("RequisitionByUID", SqlDbType.Int, ParameterDirection.Input, RequisitionByUID))
                parameters.Add(ParameterHelper.CreateParameter("RequisitionDate", SqlDbType.Date, ParameterDirection.Input, RequisitionDate))
                parameters.Add(ParameterHelper.CreateParameter("SupplierPriceTotal", SqlDbType.Money, ParameterDirection.Input, SupplierPriceTotal))

                ' The same list is stored on the result for reporting and also added to the
                ' command below.
                Dim response As New ProcResult With {
                    .ProcName = "usp_SaveSalesOrder",
                    .RootName = "SalesOrder",
                    .Parameters = parameters,
                    .ProcType = Enums.ProcType.SAVE
                }
                APSV.ShowDALHourGlass?.Invoke()
                Dim cn As New Connection
                Dim cmd As SqlCommand
                Dim timerStart As Long = Date.Now.Ticks
                Try
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(cn.ConnectionError)
                    Else
                        cmd = New SqlCommand With {
                           .Connection = cn.Conn,
                           .CommandType = CommandType.StoredProcedure,
                           .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2169),
                           .CommandText = response.ProcName}
                        cmd.Parameters.AddRange(parameters.ToArray)
                        cmd.ExecuteNonQuery()
                        ' The lookup name "@SalesOrderID" must match the name this parameter gets
                        ' from ParameterHelper. A DBNull write-back is treated as a failed save
                        ' and passes to the general Catch.
                        If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then Throw New Exception("No value was returned for SalesOrderID")
                        ' ReturnValue is set only when a value came back, so a failed save leaves
                        ' it unset.
                        response.ReturnValue = cmd.Parameters("@SalesOrderID").Value
                        response.Finalise(webUserName, timerStart)
                    End If
                Catch ex As SqlException
                    response.Finalise(webUserName, timerStart, , , ex)
                Catch ex As Exception
                    response.Finalise(webUserName, timerStart, , ex)
                Finally
                    ' Runs in Finally, so the related caches are emptied even when the save failed
                    ' or the connection never opened.
                    CacheExpiry.ExpireSaveRelatedCache()

                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                Return response
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Holds the list of caches that a sales order save invalidates, so any later Get in those
    ''' silos queries the database again.
    ''' </summary>
    Public Class CacheExpiry
        Public Shared Sub ExpireSaveRelatedCache()
            ' Each Clear drops every entry of that silo's cache, not only the entries for the
            ' saved order.
            APSV.DataLayer.Issue.CacheItemList.Clear()
            APSV.DataLayer.Issue_List.CacheItemList.Clear()
            APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.IssueAction.CacheItemList.Clear()
            APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
            APSV.DataLayer.Job.CacheItemList.Clear()
            APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
            APSV.DataLayer.Job_List.CacheItemList.Clear()
            APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
            APSV.DataLayer.Machine.CacheItemList.Clear()
            APSV.DataLayer.Machine_List.CacheItemList.Clear()
            APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()
            APSV.DataLayer.Part_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
            APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
            APSV.DataLayer.Timesheet.CacheItemList.Clear()
            APSV.DataLayer.TimesheetList.CacheItemList.Clear()
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
        End Sub
    End Class


    ''' <summary>
    ''' Cache entry for one sales order query. It adds the SalesOrderID key on top of the shared
    ''' framework CacheItem.
    ''' </summary>
    Public Class CacheItem
        Inherits MIRELIA.Common.DAL.Framework.CacheItem

        Public Property SalesOrderID As Integer?
        ''' <summary>
        ''' Builds a new single-parameter list on every read. Because of this, Get can store one
        ''' list for reporting and bind a different set to the command.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlParameter)
            Get
                Dim parameterList As New List(Of SqlParameter)
                parameterList.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
                Return parameterList
            End Get
        End Property
        ''' <summary>
        ''' Currently holds the same single SalesOrderID parameter as SQLParameters, copied into a
        ''' new list.
        ''' </summary>
        Public ReadOnly Property LinqParameters As List(Of SqlParameter)
            Get
                Dim parameterList As New List(Of SqlParameter)
                parameterList.AddRange(Me.SQLParameters)
                Return parameterList
            End Get
        End Property

        ''' <summary>
        ''' Leaves SalesOrderID as Nothing.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Sets the key that Get matches cached entries on and passes to usp_GetSalesOrder.
        ''' </summary>
        Public Sub New(SalesOrderID As Integer?)
            Me.SalesOrderID = SalesOrderID
        End Sub

    End Class
End Namespace
