' Runs the job re-open stored procedure for one job ID and returns a ProcResult holding success or
' the first error, the run time and the server's informational messages. Execute opens its own
' Connection, attaches Proc_InfoMessage to gather messages into _infoMessage, executes without
' reading rows, then hands the outcome to Finalise. Whatever the outcome, the Finally block copies
' the messages to the result, detaches the handler, empties other silos' cached lists through
' CacheExpiry.ExpireProcessRelatedCache and closes the connection.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports ProcResult = MIRELIA.Common.DAL.Framework.ProcResult

Namespace Silos.Job_ReOpen

    Public Class API

#Region " Constructors "

        Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Variables & Properties"

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Reset at the start of each Execute and filled by Proc_InfoMessage; being an instance
        ''' field, it keeps calls apart only while one Execute at a time runs per API instance.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Job_ReOpen"

        ''' <summary>
        ''' Default property, so api(id) can be written; True only when exactly one cached item has
        ''' that ID, so none or duplicates both give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Execute Method"

        Public Function Execute(Optional JobID? As Integer = Nothing) As ProcResult

            Dim parms As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            ' This Try has no Catch: an exception before the inner Try reaches the caller, but
            ' HideDALHourGlass still runs.
            Try
                parms.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

                Dim item As New ProcResult With {
                    .ProcName = "usp_ProcessJob_ReOpen",
                    .RootName = "Job_ReOpen",
                    .Parameters = parms,
                    .ProcType = Enums.ProcType.PROCESS
                }

                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim sqlCMD As New SqlCommand
                ' Taken before the connection opens, so ExecutionTime includes connect time;
                ' Finalise turns the tick difference into milliseconds, e.g. 15,000,000 ticks give
                ' 1500.
                Dim processStartTicks As Long = Date.Now.Ticks

                Try
                    _infoMessage = New Text.StringBuilder

                    Dim openConn As Boolean
                    ' OpenConn reports failure by returning False; rethrowing its message sends it
                    ' to the general catch, where Finalise records a DAL Error.
                    openConn = conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                    If Not openConn Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    sqlCMD.Connection = conn.Conn
                    sqlCMD.CommandType = CommandType.StoredProcedure
                    sqlCMD.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2191)
                    sqlCMD.CommandText = item.ProcName
                    sqlCMD.Parameters.AddRange(parms.ToArray)

                    ' Attached before execution so PRINT output and low-severity messages raised
                    ' during the call reach _infoMessage.
                    AddHandler sqlCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    sqlCMD.ExecuteNonQuery()

                    ' No cause is passed, so ErrorNumber stays Nothing and Success is True; with
                    ' logging on and no CommandText, the run is logged as SQL performance.
                    item.Finalise(webUserName, processStartTicks, Nothing, Nothing, Nothing, False)

                Catch ex1 As SqlException
                    ' SqlException must be caught before Exception, which it derives from;
                    ' Finalise maps number 50000 with a leading '*' to SQL validation and -2 to a
                    ' timeout.
                    item.Finalise(webUserName, processStartTicks, Nothing, Nothing, ex1, False)
                Catch ex2 As Exception
                    item.Finalise(webUserName, processStartTicks, Nothing, ex2, Nothing, False)
                Finally
                    ' Set in Finally so messages printed before a failure still reach the caller.
                    item.Information = _infoMessage

                    ' sqlCMD.Connection is still Nothing when OpenConn failed, because its
                    ' assignment was skipped.
                    If sqlCMD.Connection IsNot Nothing Then RemoveHandler sqlCMD.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    CacheExpiry.ExpireProcessRelatedCache()

                    ' CloseConn clears the reopen flag first, so the read of Conn inside Dispose
                    ' does not open the connection again.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return item

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

#End Region
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)

        End Sub
    End Class

    ''' <summary>
    ''' Emptying these lists makes a later Get, such as the one in Job_SimpleList, find no cached
    ''' item and go to the database.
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
            APSV.DataLayer.JobEngineer.CacheItemList.Clear()
            APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()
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
