Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Interfaces
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports System.Text
Imports MIRELIA.Common.Helpers
Imports System.Collections.Concurrent

Namespace Silos.SalesOrder_ReOpen
    ''' <summary>
    ''' Runs usp_ProcessSalesOrder_ReOpen against the user's database. No value is read back from
    ''' the procedure.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder


        Friend Property CacheItemList As BlockingCollection(Of CacheItem)

        Friend Property CacheName As String

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is true only when exactly one cached item has this id. No match, or
                ' duplicates, give False.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "SalesOrder_ReOpen"
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Failures do not escape this method. They are recorded in the returned ProcResult through
        ''' Finalise, and ReturnValue is never set.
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
                ' The parameter is input only, unlike in the quotation call, so nothing is read
                ' back after execution.
                params.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

                'Define the proc result
                procResult = New ProcResult() With {.ProcName = "usp_ProcessSalesOrder_ReOpen", .RootName = "SalesOrder_ReOpen", .Parameters = params, .ProcType = Enums.ProcType.PROCESS}

                ' The outer Finally hides the hourglass again, even when an exception is thrown.
                APSV.ShowDALHourGlass?.Invoke()

                'Create the connection & command objects
                conn = New Framework.Connection()
                cmd = New SqlCommand()
                ' Timing starts before connecting, so the elapsed time includes opening the
                ' connection.
                startTicks = Date.Now.Ticks

                ' A fresh builder on each call keeps messages from earlier calls out of this
                ' result.
                _infoMessage = New StringBuilder

                Try
                    'Open the connection to the user's DB
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        ' A failed open is thrown so that the general Exception handler records
                        ' it.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'Setup the command
                    cmd.Connection = conn.Conn
                    cmd.CommandType = System.Data.CommandType.StoredProcedure

                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2311)


                    cmd.CommandText = procResult.ProcName
                    cmd.Parameters.AddRange(params.ToArray)

                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery                  'Execute the command

                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch sex As SqlException
                    ' SqlException and other exceptions go into different Finalise arguments.
                    procResult.Finalise(webUserName, startTicks, Nothing, Nothing, sex, False)

                Catch ex As Exception
                    procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

                Finally
                    ' This block runs on success and on failure. Messages and cache clearing
                    ' happen either way.
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then
                        ' Detaching the handler stops later use of the connection from writing
                        ' into this builder.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    'Need to remove the entity from the cache
                    CacheExpiry.ExpireProcessRelatedCache()

                    'Close the connection & distroy the command object
                    If conn IsNot Nothing Then conn.CloseConn()

                    conn.Dispose()
                    cmd.Dispose()
                End Try

                ' The outer Finally still runs after this Return.
                Return procResult
            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    ''' <summary>
    ''' This has the same name as the quotation silo's class. The separate namespaces keep the two
    ''' apart, and each list is kept by hand.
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
