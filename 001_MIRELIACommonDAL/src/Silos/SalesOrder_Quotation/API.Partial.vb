Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Interfaces
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Text
Imports MIRELIA.Common.Helpers
Imports System.Collections.Concurrent

Namespace Silos.SalesOrder_Quotation
    ''' <summary>
    ''' Runs usp_ProcessSalesOrder_Quotation against the user's database and hands back the
    ''' resulting order number in ProcResult.ReturnValue.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder


        Friend Property CacheItemList As BlockingCollection(Of CacheItem)

        Friend Property CacheName As String

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is true only when exactly one cached item has this id. No match, or two or
                ' more duplicates, both give False.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "SalesOrder_Quotation"
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Database and connection failures do not escape this method. They are recorded in the
        ''' returned ProcResult through Finalise.
        ''' </summary>
        Public Function Execute(Optional ByVal SalesOrderID As Integer? = Nothing) As ProcResult

            Dim cmd As SqlCommand
            Dim conn As Framework.Connection
            Dim params As List(Of SqlParameter) = New List(Of SqlParameter)
            Dim procResult As ProcResult
            Dim webUserName As String = Nothing
            Dim startTicks As Long

            'Set the last activity date to now
            APSV.LastActivityDateTime = Date.Now

            Try
                ' The parameter is InputOutput so the procedure can write the order number back.
                ' The lookup after execution uses the name "@SalesOrderID", so renaming the
                ' parameter here means changing that lookup too.
                params.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.InputOutput, SalesOrderID))

                'Define the proc result
                procResult = New ProcResult() With {.ProcName = "usp_ProcessSalesOrder_Quotation", .RootName = "SalesOrder_Quotation", .Parameters = params, .ProcType = Enums.ProcType.PROCESS}

                ' The outer Finally hides the hourglass again, so it is cleared even when setup or
                ' the procedure throws.
                APSV.ShowDALHourGlass?.Invoke()

                'Create the connection & command objects
                conn = New Framework.Connection()
                cmd = New SqlCommand()
                ' Timing starts before the connection opens, so the elapsed time includes
                ' connecting. Ticks are 100 ns each, so 10,000,000 ticks is one second.
                startTicks = Date.Now.Ticks

                ' A fresh builder on each call keeps messages from an earlier call out of this
                ' result.
                _infoMessage = New StringBuilder
                Try
                    'Open the connection to the user's DB
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        ' A failed open is thrown here so that the general Exception handler below
                        ' records it in the result.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'Setup the command
                    cmd.Connection = conn.Conn
                    cmd.CommandType = System.Data.CommandType.StoredProcedure

                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2319)


                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(params.ToArray)

                    ' The handler is attached just before execution.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery                  'Execute the command
                    ' Casting DBNull straight to Integer? would throw, so a NULL output becomes
                    ' Nothing instead.
                    If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then
                        procResult.ReturnValue = Nothing
                    Else
                        procResult.ReturnValue = CType(cmd.Parameters("@SalesOrderID").Value, Integer?)
                    End If

                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sex As SqlException
                    ' SqlException goes into a different Finalise argument than other exceptions,
                    ' so keep the two handlers in this order.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sex, False)

                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' This block runs on success and on failure alike. Server messages collected
                    ' before an error are kept, and the related caches are cleared either way.
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        ' Detaching the handler stops later use of this connection from appending
                        ' to this call's builder.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    'Need to remove the entity from the cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    'Close the connection & distroy the command object
                    If conn IsNot Nothing Then conn.CloseConn()

                    conn.Dispose()
                End Try

                ' The outer Finally still runs after this Return.
                Return procResult
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Each server message is added on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    ''' <summary>
    ''' Empties the whole cache list of every silo named below, not just the entries for one order.
    ''' </summary>
    Public Class CacheExpiry

        Public Shared Sub ExpireProcessRelatedCache()

            'Clear Issue cache items
            APSV.DataLayer.Issue.CacheItemList.Clear()

            'Clear Issue_List cache items
            APSV.DataLayer.Issue_List.CacheItemList.Clear()

            'Clear Issue_SimpleList cache items
            APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()

            'Clear IssueAction cache items
            APSV.DataLayer.IssueAction.CacheItemList.Clear()

            'Clear IssueAction_List cache items
            APSV.DataLayer.IssueAction_List.CacheItemList.Clear()

            'Clear Job cache items
            APSV.DataLayer.Job.CacheItemList.Clear()

            'Clear Job_FullDetails cache items
            APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()

            'Clear Job_List cache items
            APSV.DataLayer.Job_List.CacheItemList.Clear()

            'Clear Job_SimpleList cache items
            APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()

            'Clear JobIssueAction_Details cache items
            APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()

            'Clear Machine cache items
            APSV.DataLayer.Machine.CacheItemList.Clear()

            'Clear Machine_List cache items
            APSV.DataLayer.Machine_List.CacheItemList.Clear()

            'Clear Machine_SimpleList cache items
            APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()

            'Clear MachineIssue cache items
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()

            'Clear Part_List cache items
            APSV.DataLayer.Part_List.CacheItemList.Clear()

            'Clear SalesOrder cache items
            APSV.DataLayer.SalesOrder.CacheItemList.Clear()

            'Clear SalesOrder_List cache items
            APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()

            'Clear SalesOrderLine cache items
            APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()

            'Clear SalesOrderLine_AncillaryList cache items
            APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()

            'Clear SalesOrderLine_GridList cache items
            APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()

            'Clear SalesOrderLine_List cache items
            APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()

            'Clear SalesOrderLine_Machine cache items
            APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()

            'Clear SalesOrderLine_SparePartList cache items
            APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()

            'Clear SaleType_BySalesOrder cache items
            APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()

            'Clear Timesheet cache items
            APSV.DataLayer.Timesheet.CacheItemList.Clear()

            'Clear TimesheetList cache items
            APSV.DataLayer.TimesheetList.CacheItemList.Clear()

            'Clear TimesheetSummary cache items
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
