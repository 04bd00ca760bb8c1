' Reads contact log rows through a stored procedure, keeps each result table in an in-memory
' cache, and deletes contact logs. API.Get first drops expired cache items, then looks for a
' cached item whose filters cover the request, queries the database only when none does, and hands
' the chosen item to ApplyLinq with the caller's filters. Delete runs its procedure and then
' always calls CacheExpiry.ExpireDeleteRelatedCache, which empties the cache lists of many data
' layer objects, this one included. Both methods invoke the hourglass callbacks around their work.
' Database and connection errors are caught and passed to Finalise on the returned object rather
' than rethrown.
Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.DAL.Helpers.ParameterHelper

Imports MIRELIA.Common.Helpers.APSV
Imports MIRELIA.Common.Helpers.GeneralHelpers

Namespace Silos.ContactLog

  Public Class API
    ''' <summary>
    ''' Credentials used to open a new connection on every Get and Delete call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Cached results shared by all calls on this instance; CacheExpiry empties it from outside.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "ContactLog"
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one item has this id, so two items with the same id give False.
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ClientID As Integer? = Nothing,
                          Optional ContactID As Integer? = Nothing,
                          Optional ContactLogID As Integer? = Nothing,
                          Optional SupplierID As Integer? = Nothing) As CacheItem
      ' If no cached item matches, RefItem stays this new item, and its MasterData is what decides
      ' whether the database is queried below.
      Dim RefItem As New CacheItem(ClientID, ContactID, ContactLogID, SupplierID)
      With RefItem
        .ProcName = "usp_GetContactLog"
        .RootName = "ContactLog"
        .RootDisplayName = "ContactLog"
      End With

      Dim webUserName As String = Nothing

      LastActivityDateTime = Date.Now

      Try
        ' Remove Expired Items
        For i As Integer = 1 To CacheItemList.Count
          Dim candidateItem As CacheItem = Nothing
          If CacheItemList.TryTake(candidateItem) AndAlso candidateItem.ExpiryDateTime > Date.Now() Then CacheItemList.Add(candidateItem)
        Next

        ' Search for MasterData according to parameters (first CachedItem found)
        For Each item In CacheItemList.OrderByDescending(Function(ordItem) ordItem.ExpiryDateTime)
          ' A truncated item is reused only when all four filters match exactly, since its table
          ' may lack rows needed for any other combination.
          If item.IsMaxRows Then
            If ExactMatch(item.ClientID, ClientID) AndAlso
             ExactMatch(item.ContactID, ContactID) AndAlso
             ExactMatch(item.ContactLogID, ContactLogID) AndAlso
             ExactMatch(item.SupplierID, SupplierID) Then

              RefItem = item
              Exit For
            End If
          Else
            ' For a complete item, each filter it was loaded with must match the request, while a
            ' filter it was loaded without does not restrict reuse. For example, an item loaded
            ' with only ClientID 5 can serve a request for ClientID 5 and ContactID 7.
            If item.ClientID IsNot Nothing AndAlso Not ExactMatch(item.ClientID, ClientID) Then
              Continue For
            End If

            If item.ContactID IsNot Nothing AndAlso Not ExactMatch(item.ContactID, ContactID) Then
              Continue For
            End If

            If item.ContactLogID IsNot Nothing AndAlso Not ExactMatch(item.ContactLogID, ContactLogID) Then
              Continue For
            End If

            If item.SupplierID IsNot Nothing AndAlso Not ExactMatch(item.SupplierID, SupplierID) Then
              Continue For
            End If

            RefItem = item
            Exit For
          End If
        Next

        ' If necessary refresh MasterData
        If RefItem.MasterData Is Nothing Then
          With RefItem
            ' Current time in ticks serves as the new item's id.
            .CacheItemID = Date.Now.Ticks
            .QueryTimeout = APSV.DataLayer.GetQueryTimeout(2325)
            .CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2325)
            .MaxRows = APSV.DataLayer.GetMaxRows(2325)
            Dim ADOConn As New Connection
            Dim SQLCommand As SqlClient.SqlCommand
            Dim DataAdapter As New SqlClient.SqlDataAdapter
            Dim DataTable As New DataTable
            Dim StartDateTime As Long = Date.Now.Ticks


            'Build SQL Parameters
            .Parameters = .SQLParameters

            'Call Stored Procedure
            Try
              ' Shown here and hidden in the outer Finally, so it is hidden even on the early
              ' error return.
              ShowDALHourGlass?.Invoke()

              If Not ADOConn.OpenConn(_appDbCredentials.Server,
                               _appDbCredentials.Database,
                               _appDbCredentials.UserName,
                               _appDbCredentials.Password) Then
                ' A failed open becomes an exception so the catch below records it through
                ' Finalise.
                Throw New Exception(ADOConn.ConnectionError)
              End If

              SQLCommand = New SqlClient.SqlCommand
              SQLCommand.Connection = ADOConn.Conn
              SQLCommand.CommandType = CommandType.StoredProcedure
              SQLCommand.CommandTimeout = .QueryTimeout
              SQLCommand.CommandText = .ProcName
              SQLCommand.Parameters.AddRange(.SQLParameters.ToArray)
              DataAdapter.SelectCommand = SQLCommand

              ' Suspends notifications, index maintenance and constraints while the adapter fills
              ' the table.
              DataTable.BeginLoadData()
              DataAdapter.Fill(DataTable)
              DataTable.EndLoadData()

              ' Check for MaxRows
              If DataTable.Rows.Count > .MaxRows Then
                .IsMaxRows = True
                DataTable = If(.MaxRows.Value <= 0, DataTable.Clone(), DataTable.AsEnumerable.Take(.MaxRows.Value).CopyToDataTable)
              End If

              .MasterData = DataTable
              ' Only successfully filled items reach the cache, so a failed load is retried on the
              ' next call.
              CacheItemList.Add(RefItem)

              .Finalise(webUserName, StartDateTime, Nothing, Nothing, Nothing, False)

            Catch ex As SqlClient.SqlException
              ' SQL errors go in a different Finalise argument from other exceptions, so the
              ' result can tell them apart.
              .Finalise(webUserName, StartDateTime, Nothing, Nothing, ex, False)

            Catch ex2 As Exception
              .Finalise(webUserName, StartDateTime, Nothing, ex2, Nothing, False)

            Finally
              ' Closes the connection and disposes the adapter whether the fill succeeded or
              ' failed.
              If ADOConn IsNot Nothing Then
                ADOConn.CloseConn()
              End If
              ADOConn.Dispose()
              DataAdapter.Dispose()
            End Try

            'Post Process on Errors
            If Not .Success Then
              Return RefItem
            End If
          End With
        End If

        ' Runs for truncated items whether they came from the cache or were just loaded.
        If RefItem.IsMaxRows Then
          'Handle Max Rows Reached
          HandleDALIsMaxRows?.Invoke(RefItem)
        End If

        ' Apply Linq
        Return RefItem.ApplyLinq(ClientID, ContactID, ContactLogID, SupplierID)

      Finally
        HideDALHourGlass?.Invoke()
      End Try
    End Function
    ''' <summary>
    ''' Deletes one contact log through a stored procedure and returns a ProcResult carrying the
    ''' outcome and any error instead of throwing.
    ''' </summary>
    Public Function Delete(ContactLogID As Integer?) As ProcResult
        Dim ParamList As New List(Of SqlClient.SqlParameter)
        Dim ProcResult As ProcResult
        Dim webUserName As String = Nothing

        LastActivityDateTime = Date.Now

        Try
            ParamList.Add(CreateParameter("ContactLogID", SqlDbType.Int, ParameterDirection.Input, ContactLogID))

            ProcResult = New ProcResult

            With ProcResult
                .ProcName = "usp_DeleteContactLog"
                .RootName = "ContactLog"
                .Parameters = ParamList
                .ProcType = Enums.ProcType.DELETE
            End With

            ShowDALHourGlass?.Invoke()

            Dim ADOConn As New Connection

            Dim SQLCommand As SqlClient.SqlCommand
            Dim StartDateTime As Long = Date.Now.Ticks

            Try
                'Call Stored Procedure
                If Not ADOConn.OpenConn(_appDbCredentials.Server,
                               _appDbCredentials.Database,
                               _appDbCredentials.UserName,
                               _appDbCredentials.Password) Then
                    Throw New Exception(ADOConn.ConnectionError)
                End If

                SQLCommand = New SqlClient.SqlCommand
                SQLCommand.Connection = ADOConn.Conn
                SQLCommand.CommandType = CommandType.StoredProcedure
                ' The timeout is looked up on each call rather than stored on the result.
                SQLCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2321)
                SQLCommand.CommandText = ProcResult.ProcName
                SQLCommand.Parameters.AddRange(ParamList.ToArray)
                ' No result set or affected row count is read; success is judged only by the
                ' absence of an exception.
                SQLCommand.ExecuteNonQuery()

                ProcResult.Finalise(webUserName, StartDateTime, Nothing, Nothing, Nothing, False)

            Catch ex As SqlClient.SqlException
                ProcResult.Finalise(webUserName, StartDateTime, Nothing, Nothing, ex, False)

            Catch ex As Exception
                ProcResult.Finalise(webUserName, StartDateTime, Nothing, ex, Nothing, False)

            Finally
                ' Done in Finally, so the related caches are cleared even when the delete fails.
                CacheExpiry.ExpireDeleteRelatedCache()

                If ADOConn IsNot Nothing Then
                    ADOConn.CloseConn()
                End If
                ADOConn.Dispose()
            End Try

            Return ProcResult

        Finally
            HideDALHourGlass?.Invoke()

        End Try
    End Function
  End Class

  Public Class CacheExpiry
    ''' <summary>
    ''' Empties the cache list of each data layer object listed here, including this ContactLog
    ''' cache, so that the next Get on any of them queries the database again.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      APSV.DataLayer.Client.CacheItemList.Clear()
      APSV.DataLayer.Client_List.CacheItemList.Clear()
      APSV.DataLayer.Client_Search.CacheItemList.Clear()
      APSV.DataLayer.Client_SimpleList.CacheItemList.Clear()
      APSV.DataLayer.ContactLog.CacheItemList.Clear()
      APSV.DataLayer.ContactLog_ActionCount.CacheItemList.Clear()
      ' Set alongside clearing the action count cache.
      IsRefreshMenuCount = True
      APSV.DataLayer.ContactLog_ActionList.CacheItemList.Clear()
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
      APSV.DataLayer.Supplier.CacheItemList.Clear()
      APSV.DataLayer.Supplier_List.CacheItemList.Clear()
      APSV.DataLayer.Supplier_Search.CacheItemList.Clear()
      APSV.DataLayer.Timesheet.CacheItemList.Clear()
      APSV.DataLayer.TimesheetList.CacheItemList.Clear()
      APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

    End Sub

  End Class
End Namespace
