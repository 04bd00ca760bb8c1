' Runs the stored procedure usp_ProcessSalesOrder_CalcTotals for one sales order id and reports
' the outcome in a ProcResult instead of throwing. Execute builds the parameter and the result and
' opens a connection with the stored credentials. It runs the procedure with no result set while
' Proc_InfoMessage collects server messages into _infoMessage. Success and caught errors both go
' through Finalise. Whatever happens, the messages are attached, the handler is detached, the
' related caches are cleared through CacheExpiry, the connection is closed and the hourglass
' callback is hidden.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.SalesOrder_CalcTotals

    ''' <summary>
    ''' Each instance keeps its credentials and a message buffer that every Execute call replaces;
    ''' nothing in this class adds items to CacheItemList.
    ''' </summary>
    Public Class API

#Region "Private / Internal Variables"

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

#End Region

#Region "Property Setters and Getters"

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrder_CalcTotals"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Scans the list linearly and returns True only when exactly one item matches, so
                ' ids 5 and 5 give a count of 2 and a result of False, and an empty list gives
                ' False.
                Return (Me.CacheItemList.Where(Function(item) (item.CacheItemID = id)).Count() = 1)
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Procedure Functions"

        ''' <summary>
        ''' When SalesOrderID is omitted, Nothing is handed to CreateParameter as the value; errors
        ''' inside the inner Try are caught and recorded on the ProcResult rather than rethrown.
        ''' </summary>
        Public Function Execute(Optional SalesOrderID As Integer? = Nothing
        ) As ProcResult

            Dim fn_return_value As ProcResult
            Dim sqlParameterList As New List(Of SqlParameter)()
            Dim webUserName As String = Nothing

            ' Stamped before any work, so the activity time moves forward even when the call later
            ' fails.
            APSV.LastActivityDateTime = System.DateTime.Now

            Try

                sqlParameterList.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

                fn_return_value = New ProcResult() With {
                    .ProcName = "usp_ProcessSalesOrder_CalcTotals",
                    .RootName = "SalesOrder_CalcTotals",
                    .Parameters = sqlParameterList,
                    .ProcType = Constants.Enums.ProcType.PROCESS
               }

                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As Connection = New Connection()

                Dim cmd As SqlCommand = New SqlCommand()

                ' This tick count is taken before the open and handed to every Finalise call, so
                ' it covers the connection time as well as the procedure.
                Dim start As Long = DateTime.Now.Ticks

                ' A fresh buffer is made before the open, so this call's messages don't mix
                ' with an earlier call's.
                _infoMessage = New StringBuilder()
                Try

                    ' A failed open becomes a plain Exception carrying ConnectionError, which the
                    ' general Catch below records, so the caller sees it in the ProcResult.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        Throw New Exception(conn.ConnectionError)

                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2221)
                    cmd.CommandText = fn_return_value.ProcName
                    cmd.Parameters.AddRange(sqlParameterList.ToArray())

                    ' Attached only after the open succeeds and before execution, so messages
                    ' raised by the procedure land in this call's buffer.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    fn_return_value.Finalise(webUserName, start, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    ' SqlException is caught before the general Exception, so SQL errors reach
                    ' Finalise in their own argument slot, separate from other failures.
                    fn_return_value.Finalise(webUserName, start, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    fn_return_value.Finalise(webUserName, start, Nothing, ex, Nothing, False)

                Finally

                    ' Set on every path, so a failed open still yields a buffer, just an empty
                    ' one.
                    fn_return_value.Information = _infoMessage

                    ' cmd.Connection is assigned only after a successful open, so when the open
                    ' fails there is no handler to remove.
                    If cmd.Connection IsNot Nothing Then

                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    End If

                    ' Runs after failures too, so cached reads are dropped even when the procedure
                    ' may not have completed.
                    Call CacheExpiry.ExpireProcessRelatedCache()

                    If conn IsNot Nothing Then

                        conn.CloseConn()

                    End If

                    conn.Dispose()

                End Try

                Return fn_return_value

            Finally

                ' Outer Finally, so the hourglass is hidden on every exit, including errors raised
                ' before the inner Try.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

#Region "Cache Functions"

        ''' <summary>
        ''' Appends each server message as its own line, in arrival order, to the buffer created by
        ''' the current Execute.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Empties the CacheItemList of a fixed set of silos on the shared APSV.DataLayer, so their
    ''' next reads cannot serve data cached before a processing run.
    ''' </summary>
    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()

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

End Namespace
