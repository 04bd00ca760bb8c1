' Runs the sales-order cancel stored procedure for one order ID and reports the outcome in a
' ProcResult instead of throwing. Execute opens a connection from the constructor's credentials,
' runs the procedure as a non-query and gathers server info messages into a per-call buffer
' through Proc_InfoMessage. Whether the call succeeds or fails, Execute then attaches those
' messages to the result, detaches the handler, clears related data-layer caches through
' CacheExpiry and closes the connection.
Imports System.Data
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.SalesOrder_Cancel
Public Class API
 
  Dim _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Execute replaces this buffer on each call, so messages from an earlier run never reach a later
  ''' result.
  ''' </summary>
  Dim _infoMessage As Text.StringBuilder

  Public Sub New(appDbCredentials As AppDBCredentials)
    MyBase.New
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function Execute(Optional SalesOrderID As Integer? = Nothing) As ProcResult
    Dim parameters As New List(Of SqlParameter)
    Dim webUserName As String = Nothing

    ' This is set before the Try, so activity is recorded even if building the parameter fails.
    APSV.LastActivityDateTime = Date.Now

    Try
      parameters.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

      Dim result As New ProcResult
        result.ProcName = "usp_ProcessSalesOrder_Cancel"
        result.RootName = "SalesOrder_Cancel"
        result.Parameters = parameters
        result.ProcType = Constants.Enums.ProcType.PROCESS

        APSV.ShowDALHourGlass?.Invoke()

        Dim conn As New Connection
        Dim cmd As New SqlClient.SqlCommand
        Dim start As Long = Date.Now.Ticks
        _infoMessage = New Text.StringBuilder
        Try
          ' A failed open becomes an exception that the general Catch below records in the result,
          ' so it never reaches the caller.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(conn.ConnectionError)
          End If
          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2313)
          cmd.CommandText = result.ProcName
          cmd.Parameters.AddRange(parameters.ToArray)
          ' The handler is attached just before execution, so only messages raised during this
          ' procedure run are appended.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()
          result.Finalise(webUserName, start, Nothing, Nothing, Nothing, False)
        Catch xsql As SqlException
          ' This Catch must stay ahead of the general one, because Finalise takes database errors
          ' in its fifth argument and all other errors in its fourth.
          result.Finalise(webUserName, start, Nothing, Nothing, xsql, False)
        Catch ex As Exception
          result.Finalise(webUserName, start, Nothing, ex, Nothing, False)
        Finally
          result.Information = _infoMessage
          ' cmd.Connection is still Nothing when opening failed, and RemoveHandler on it would
          ' throw from inside Finally.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Because this runs in Finally, the caches are cleared even when the procedure failed
          ' partway.
          CacheExpiry.ExpireProcessRelatedCache()

          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

      Return result

    Finally
      ' This runs on every exit, including exceptions from building the parameter, which the outer
      ' Try lets propagate.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class
Public Class CacheExpiry

  ''' <summary>
  ''' Empties each listed CacheItemList, so later reads from those caches cannot return entries from
  ''' before the order changed.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()
    APSV.DataLayer.Issue.CacheItemList.Clear
    APSV.DataLayer.Issue_List.CacheItemList.Clear
    APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear
    APSV.DataLayer.IssueAction.CacheItemList.Clear
    APSV.DataLayer.IssueAction_List.CacheItemList.Clear
    APSV.DataLayer.Job.CacheItemList.Clear
    APSV.DataLayer.Job_FullDetails.CacheItemList.Clear
    APSV.DataLayer.Job_List.CacheItemList.Clear
    APSV.DataLayer.Job_SimpleList.CacheItemList.Clear
    APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear
    APSV.DataLayer.Machine.CacheItemList.Clear
    APSV.DataLayer.Machine_List.CacheItemList.Clear
    APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear
    APSV.DataLayer.MachineIssue.CacheItemList.Clear
    APSV.DataLayer.Part_List.CacheItemList.Clear
    APSV.DataLayer.SalesOrder.CacheItemList.Clear
    APSV.DataLayer.SalesOrder_List.CacheItemList.Clear
    APSV.DataLayer.SalesOrderLine.CacheItemList.Clear
    APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear
    APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear
    APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear
    APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear
    APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear
    APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear
    APSV.DataLayer.Timesheet.CacheItemList.Clear
    APSV.DataLayer.TimesheetList.CacheItemList.Clear
    APSV.DataLayer.TimesheetSummary.CacheItemList.Clear

  End Sub

End Class
End Namespace
