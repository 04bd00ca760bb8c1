' Runs the usp_ProcessIssue_Close stored procedure for one issue, reports the outcome in a
' ProcResult and then clears the caches that closing an issue can make stale. Execute opens its
' own connection and collects SQL Server info messages into a StringBuilder through
' Proc_InfoMessage while the command runs. It then always releases the connection and hides the
' hourglass. CacheExpiry.ExpireProcessRelatedCache is called from Execute's Finally block, so the
' caches are cleared whether the procedure succeeded or failed.
Imports System.Data.SqlClient
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Issue_Close
    Public Class API

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Replaced with a new builder at the start of each Execute, filled by Proc_InfoMessage and
        ''' then handed to the ProcResult.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)
        Friend Property CacheName As String = "Issue_Close"
        ''' <summary>
        ''' True only when exactly one cached item has the given ID; both zero matches and duplicate
        ''' matches give False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Dim cacheItems = CacheItemList.Where(Function(item) item.CacheItemID = id)
                Return cacheItems.Count = 1
            End Get
        End Property

        Public Sub New(
ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
        ''' <summary>
        ''' Exceptions from opening the connection or running the procedure are caught and passed to
        ''' Finalise rather than rethrown, so callers must check the returned ProcResult.
        ''' </summary>
        Public Function Execute(
Optional ByVal IssueID As Integer? = Nothing) As DAL.Framework.ProcResult
            Dim params As New List(Of SqlParameter)
            ' Stays Nothing in this method and is passed as is to every Finalise call.
            Dim webUserName As String = Nothing
            ' Updated before anything else, so even a failed call counts as activity.
            APSV.LastActivityDateTime = DateTime.Now
            Try
                params.Add(Helpers.ParameterHelper.CreateParameter("IssueID", SqlDbType.Int, ParameterDirection.Input, IssueID))

                Dim procResult As New DAL.Framework.ProcResult With {
    .ProcName = "usp_ProcessIssue_Close",
    .RootName = "Issue_Close",
    .Parameters = params,
    .ProcType = DAL.Constants.Enums.ProcType.PROCESS}
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New DAL.Framework.Connection
                Dim cmd As New SqlCommand
                ' Start time in ticks, handed to every Finalise call together with the outcome.
                Dim ticks As Long = DateTime.Now.Ticks

                _infoMessage = New System.Text.StringBuilder
                Try
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                            _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2305)            '** timeout is specified on stored proc level
                    cmd.CommandText = procResult.ProcName

                    cmd.Parameters.AddRange(params.ToArray)

                    ' Attached just before execution and removed in Finally, so messages raised by
                    ' this call land in this call's builder and the handler does not stay on the
                    ' connection.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    procResult.Finalise(webUserName, ticks)
                Catch sqEx As SqlException
                    ' SqlException goes in the fifth argument and other exceptions in the fourth,
                    ' keeping SQL errors apart from general failures.
                    procResult.Finalise(webUserName, ticks, , , sqEx)
                Catch ex As Exception
                    procResult.Finalise(webUserName, ticks, , ex)
                Finally
                    ' Set in Finally so info messages collected before a failure are still
                    ' returned with the result.
                    procResult.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    '** need to expire any DB cache entries that this stored procedure would have invalidated
                    CacheExpiry.ExpireProcessRelatedCache()


                    ' conn is always set by New above, so both the close and the dispose run.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult
            Finally

                ' The outer Finally hides the hourglass even when Finalise or the cache expiry
                ' throws, matching the show call made before the connection opens.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function
        Private Sub Proc_InfoMessage(
ByVal sender As Object,
ByVal e As SqlInfoMessageEventArgs)

            '* add each info message to the StringBuilder
            _infoMessage.AppendLine(e.Message)

        End Sub

    End Class
    Public Class CacheExpiry


        ''' <summary>
        ''' The same thirteen caches as the issue save path; this runs after every Execute, whatever
        ''' its outcome.
        ''' </summary>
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
            APSV.DataLayer.MachineIssue.CacheItemList.Clear()
            APSV.DataLayer.Timesheet.CacheItemList.Clear()
            APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
