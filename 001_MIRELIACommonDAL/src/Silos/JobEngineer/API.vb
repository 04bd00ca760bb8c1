Imports System.Collections.Generic
Imports System.Linq
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.Constants
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports MIRELIA.Common.BLL

Namespace Silos.JobEngineer
''' <summary>
''' Reads, saves and deletes JobEngineer records through stored procedures. Reads go through an
''' in-memory cache held by this instance.
''' </summary>
Public Class API

#Region " Properties "
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Cached results live only as long as this instance. Entries leave by expiry in Get or by a
    ''' Clear from CacheExpiry.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "JobEngineer"


#Region " Cache Exists "
    ''' <summary>
    ''' This counts matches instead of testing for any, so two items sharing an ID give False.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#End Region


#Region " Constructor "
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
#End Region


#Region " Functions "

#Region " Get "
    ''' <summary>
    ''' Both filters are optional, and Nothing means no filter on that column. A failed read returns
    ''' the CacheItem with Success False instead of throwing.
    ''' </summary>
    Public Function [Get](Optional ByVal JobEngineerID As Integer? = Nothing,
                           Optional ByVal JobID As Integer? = Nothing
                          ) As CacheItem

        ' The requested filters are stored on the new item, so once it is cached, later lookups
        ' compare against what this call asked for.
        Dim cacheResult As New CacheItem(JobEngineerID, JobID)

        cacheResult.ProcName = "usp_GetJobEngineer"
        cacheResult.RootName = "JobEngineer"
        cacheResult.RootDisplayName = "JobEngineer"

        Dim webUserName As String = Nothing

        ' This is set on every call, including pure cache hits, so it records any activity, not
        ' only database work.
        APSV.LastActivityDateTime = Date.Now

        Try

            'NOTE: This code checks for IsMaxRows at two different levels to ensure that
            '      the maxRows test is performed fully wthout excessive checking
            '
            '       Top Level:  A Get was previously performed against the cache that resulted in 
            '                   too many rows... so consider the new request as invalid
            '
            '       Bottom Level: A Get was previously performed that was not too many rows... in this
            '                     case this request may be filtered so MaxRows will not be an issue

            'Expire cache
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
            Next

            'Find latest cache data to match request:
            For Each item In (From cacheItem In CacheItemList Order By cacheItem.ExpiryDateTime Descending)

                ' Items are tried newest expiry first, so the most recent match wins. A truncated
                ' item is reused only when both filters pass ExactMatch, since the rows it dropped
                ' may be the ones another filter needs. A complete item with no value on a filter
                ' matches any request value there, and ApplyLinq narrows it later. For example, a
                ' cached full set with JobID Nothing can answer a request for JobID 42.
                If item.IsMaxRows Then

                    '**** TOP LEVEL
                    If GeneralHelpers.ExactMatch(item.JobEngineerID, JobEngineerID) _
                        AndAlso GeneralHelpers.ExactMatch(item.JobID, JobID) Then

                        cacheResult = item
                        Exit For

                    End If

                Else

                    '**** BOTTOM LEVEL
                    If item.JobEngineerID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.JobEngineerID, JobEngineerID) Then Continue For
                    If item.JobID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.JobID, JobID) Then Continue For

                    cacheResult = item
                    Exit For

                End If

            Next

            ' MasterData is still Nothing only when no cached item matched, so this block is the
            ' cache-miss path.
            If cacheResult.MasterData Is Nothing Then

                ' Ticks are 100-nanosecond units, so two calls in the same tick get equal IDs, and
                ' CacheExists then reports False for both.
                cacheResult.CacheItemID = Date.Now.Ticks
                cacheResult.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2296)
                cacheResult.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2296)
                cacheResult.MaxRows = APSV.DataLayer.GetMaxRows(2296)

                Dim conn As New Connection
                Dim sqlComm As SqlCommand
                Dim sqlDataAdapter As New SqlDataAdapter
                Dim dt As New DataTable()

                ' The start time is taken before the connection opens and is passed to Finalise in
                ' every outcome.
                Dim t As Long = DateTime.Now.Ticks

                cacheResult.Parameters = cacheResult.SQLParameters

                Try

                    'NOTE: When investigating TIMEOUT issues, it's important to realise that the HOUR GLASS (POINTER) can
                    '      be turned off by the client when the CLIENT TIMEOUT occurs. As a result most users upon seeing the
                    '      normal pointer will not know whether the Web Service is actually still processing busily... hence 
                    '      producing very slow response overall. 
                    '
                    '       All SPs should ideally match CLIENT TIMEOUTS
                    '       ALSO
                    '       You can use this hour glass to track when the last time the web service did anything at all... 
                    '       and hence help trace down when the Web Server / IIS was restarted
                    '       AND
                    '       This could help trace down whether the Web Server / IIS stopped being active at a certain 
                    '       point in time

                    'HOUR GLASS
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open becomes an exception so it takes the same Finalise path as
                    ' query errors.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        Throw New Exception(conn.ConnectionError)

                    End If

                    'Run proc
                    sqlComm = New SqlCommand
                    With sqlComm
                        .Connection = conn.Conn
                        .CommandType = CommandType.StoredProcedure
                        ' CommandTimeout is in seconds, and 0 means wait indefinitely.
                        .CommandTimeout = cacheResult.QueryTimeout
                        .CommandText = cacheResult.ProcName

                        .Parameters.AddRange(cacheResult.SQLParameters.ToArray)

                    End With

                    'Return data
                    sqlDataAdapter.SelectCommand = sqlComm
                    ' BeginLoadData suspends constraint checks and index upkeep during Fill.
                    ' EndLoadData turns them back on and throws ConstraintException if the loaded
                    ' rows break a constraint.
                    dt.BeginLoadData()

                    sqlDataAdapter.Fill(dt)

                    dt.EndLoadData()

                    ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                    ' the first 500 rows are kept in the order the procedure sent them. With
                    ' MaxRows 0 and any rows, an empty table with the same columns is cached.
                    Dim dtRowCount As Integer = dt.Rows.Count

                    'MaxRows testing:
                    '************************************************************************************************************
                    'NOTE: If MaxRows Filters on a X_List table are applied then the DT Row Count can never pass this point
                    '************************************************************************************************************
                    If dtRowCount > cacheResult.MaxRows Then

                        'Take top number of rows only
                        cacheResult.IsMaxRows = True
                        dt = If(cacheResult.MaxRows <= 0, dt.Clone(), dt.AsEnumerable.Take(cacheResult.MaxRows).CopyToDataTable)

                    End If

                    ' The item reaches CacheItemList only after Fill and trimming succeed; any
                    ' exception before this leaves it out of the cache.
                    cacheResult.MasterData = dt

                    'cache update
                    CacheItemList.Add(cacheResult)

                    'Additional processing
                    cacheResult.Finalise(webUserName, t, Nothing, Nothing, Nothing, False)


                Catch ExSQL As SqlException

                    cacheResult.Finalise(webUserName, t, Nothing, Nothing, ExSQL, False)

                Catch ex As Exception

                    cacheResult.Finalise(webUserName, t, Nothing, ex, Nothing, False)

                Finally

                    conn?.CloseConn()
                    conn.Dispose()

                    sqlDataAdapter.Dispose()

                End Try

                If Not cacheResult.Success Then

                    'NOTE: Empty MasterData might be added to cache but at least post operation information
                    '      will be kept for handling on the Client... consuming code needs to be wary of checking 
                    '      filteredResult.Success = False

                    Return cacheResult

                End If


            End If

            'ISMAXROWS HANDLING
            If cacheResult.IsMaxRows Then

                ' This also runs for cache hits, so the handler is told every time truncated data
                ' is served.
                APSV.HandleDALIsMaxRows?.Invoke(cacheResult)

            End If

            ' Cached data may be wider than this request, so the filters are applied again on
            ' every return, hit or miss.
            Return cacheResult.ApplyLinq(JobEngineerID, JobID)

        Finally

            'HOUR GLASS
            APSV.HideDALHourGlass?.Invoke()

        End Try


    End Function
#End Region

#Region " Save "
    ''' <summary>
    ''' Connection and procedure errors are reported through the returned ProcResult. Errors raised
    ''' before that step, such as while building parameters, reach the caller.
    ''' </summary>
    Public Function Save(ByVal AcceptanceCustomerContactID As Integer?,  _
                           ByVal CustomerRemarks As String,  _
                           ByVal EngineerRemarks As String,  _
                           ByVal EngineerUID As Integer?,  _
                           ByVal IsMachineFullyOperational As Boolean, _
                           ByVal IsSafetyFunctionsOperational As Boolean, _
                           ByVal JobEngineerID As Integer?,  _
                           ByVal JobID As Integer?,  _
                           ByVal ReportIssueDate As Date? _
                          ) As ProcResult

        Dim parameters As New List(Of SqlParameter)

        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            parameters.Add(ParameterHelper.CreateParameter("AcceptanceCustomerContactID", SqlDbType.Int, ParameterDirection.Input, AcceptanceCustomerContactID))
            parameters.Add(ParameterHelper.CreateParameter("CustomerRemarks", SqlDbType.VarChar, ParameterDirection.Input, CustomerRemarks))
            parameters.Add(ParameterHelper.CreateParameter("EngineerRemarks", SqlDbType.VarChar, ParameterDirection.Input, EngineerRemarks))
            parameters.Add(ParameterHelper.CreateParameter("EngineerUID", SqlDbType.Int, ParameterDirection.Input, EngineerUID))
            parameters.Add(ParameterHelper.CreateParameter("IsMachineFullyOperational", SqlDbType.Bit, ParameterDirection.Input, IsMachineFullyOperational))
            parameters.Add(ParameterHelper.CreateParameter("IsSafetyFunctionsOperational", SqlDbType.Bit, ParameterDirection.Input, IsSafetyFunctionsOperational))
            ' This is InputOutput so the procedure can send back the record ID, which becomes
            ' ReturnValue.
            parameters.Add(ParameterHelper.CreateParameter("JobEngineerID", SqlDbType.Int, ParameterDirection.InputOutput, JobEngineerID))
            parameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            parameters.Add(ParameterHelper.CreateParameter("ReportIssueDate", SqlDbType.Date, ParameterDirection.Input, ReportIssueDate))

            Dim procResult As New ProcResult
            procResult.ProcName = "usp_SaveJobEngineer"
            procResult.RootName = "JobEngineer"
            procResult.Parameters = parameters
            procResult.ProcType = Enums.ProcType.SAVE

            'HOUR GLASS
            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim sqlComm As SqlCommand

            Dim t As Long = DateTime.Now.Ticks
            ' The Finally below empties the related caches even when the save fails, so a failed
            ' save still forces fresh reads.
            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                    Throw New Exception(conn.ConnectionError)

                End If

                sqlComm = New SqlCommand
                With sqlComm
                    .Connection = conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2298)
                    .CommandText = procResult.ProcName

                    .Parameters.AddRange(parameters.ToArray)
                    .ExecuteNonQuery()


                    'Populate output parameter
                    If Not .Parameters("@JobEngineerID").Value Is DBNull.Value Then

                        ' This name must match the one ParameterHelper gave the parameter. A null
                        ' ID from the procedure is treated as a failed save.
                        procResult.ReturnValue = CType(.Parameters("@JobEngineerID").Value, Integer?)

                    Else

                        Throw New Exception("No value was returned for JobEngineerID")

                    End If

                End With

                procResult.Finalise(webUserName, t, Nothing, Nothing, Nothing, False)

            Catch ExSQL As SqlException

                procResult.Finalise(webUserName, t, Nothing, Nothing, ExSQL, False)

            Catch ex As Exception

                procResult.Finalise(webUserName, t, Nothing, ex, Nothing, False)

            Finally

                'CACHE CLEAR
                CacheExpiry.ExpireSaveRelatedCache()

                conn?.CloseConn()
                conn.Dispose()

            End Try


            Return procResult

        Finally

            'HOUR GLASS
            APSV.HideDALHourGlass?.Invoke()

        End Try


    End Function
#End Region

#Region " Delete "
    ''' <summary>
    ''' The ID goes to the procedure as given, with no check here for Nothing. Related caches are
    ''' emptied whatever the outcome.
    ''' </summary>
    Public Function Delete(ByVal JobEngineerID As Integer?) As ProcResult

        Dim parameters As New List(Of SqlParameter)

        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = Date.Now

        Try

            parameters.Add(ParameterHelper.CreateParameter("JobEngineerID", SqlDbType.Int, ParameterDirection.Input, JobEngineerID))

            Dim procResult As New ProcResult
            procResult.ProcName = "usp_DeleteJobEngineer"
            procResult.RootName = "JobEngineer"
            procResult.Parameters = parameters
            procResult.ProcType = Enums.ProcType.DELETE

            'HOUR GLASS
            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim sqlComm As SqlCommand

            Dim t As Long = DateTime.Now.Ticks
            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                    Throw New Exception(conn.ConnectionError)

                End If

                sqlComm = New SqlCommand
                With sqlComm
                    .Connection = conn.Conn
                    .CommandType = CommandType.StoredProcedure
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2294)
                    .CommandText = procResult.ProcName

                    .Parameters.AddRange(parameters.ToArray)
                    .ExecuteNonQuery()

                End With

                procResult.Finalise(webUserName, t, Nothing, Nothing, Nothing, False)

            Catch ExSQL As SqlException

                procResult.Finalise(webUserName, t, Nothing, Nothing, ExSQL, False)

            Catch ex As Exception

                procResult.Finalise(webUserName, t, Nothing, ex, Nothing, False)

            Finally

                'CACHE CLEAR
                CacheExpiry.ExpireDeleteRelatedCache()

                conn?.CloseConn()
                conn.Dispose()

            End Try


            Return procResult

        Finally

            'HOUR GLASS
            APSV.HideDALHourGlass?.Invoke()

        End Try


    End Function
#End Region

#End Region


End Class
''' <summary>
''' Both lists below hold the same caches. A cache that depends on JobEngineer data must be added to
''' each so that saves and deletes both clear it.
''' </summary>
Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()

        'Issue
        APSV.DataLayer.Issue.CacheItemList.Clear()

        'Issue_List
        APSV.DataLayer.Issue_List.CacheItemList.Clear()

        'Issue_SimpleList
        APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()

        'IssueAction
        APSV.DataLayer.IssueAction.CacheItemList.Clear()

        'IssueAction_List
        APSV.DataLayer.IssueAction_List.CacheItemList.Clear()

        'Job
        APSV.DataLayer.Job.CacheItemList.Clear()

        'Job_FullDetails
        APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()

        'Job_List
        APSV.DataLayer.Job_List.CacheItemList.Clear()

        'Job_SimpleList
        APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()

        'JobEngineer
        APSV.DataLayer.JobEngineer.CacheItemList.Clear()

        'JobEngineer_List
        APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()

        'JobIssueAction_Details
        APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()

        'MachineIssue
        APSV.DataLayer.MachineIssue.CacheItemList.Clear()

        'Timesheet
        APSV.DataLayer.Timesheet.CacheItemList.Clear()

        'TimesheetList
        APSV.DataLayer.TimesheetList.CacheItemList.Clear()

        'TimesheetSummary
        APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()

        'Issue
        APSV.DataLayer.Issue.CacheItemList.Clear()

        'Issue_List
        APSV.DataLayer.Issue_List.CacheItemList.Clear()

        'Issue_SimpleList
        APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()

        'IssueAction
        APSV.DataLayer.IssueAction.CacheItemList.Clear()

        'IssueAction_List
        APSV.DataLayer.IssueAction_List.CacheItemList.Clear()

        'Job
        APSV.DataLayer.Job.CacheItemList.Clear()

        'Job_FullDetails
        APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()

        'Job_List
        APSV.DataLayer.Job_List.CacheItemList.Clear()

        'Job_SimpleList
        APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()

        'JobEngineer
        APSV.DataLayer.JobEngineer.CacheItemList.Clear()

        'JobEngineer_List
        APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()

        'JobIssueAction_Details
        APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()

        'MachineIssue
        APSV.DataLayer.MachineIssue.CacheItemList.Clear()

        'Timesheet
        APSV.DataLayer.Timesheet.CacheItemList.Clear()

        'TimesheetList
        APSV.DataLayer.TimesheetList.CacheItemList.Clear()

        'TimesheetSummary
        APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

    End Sub
End Class
End Namespace
