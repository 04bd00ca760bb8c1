' Reads, saves and deletes Issue records through stored procedures, and keeps fetched results in
' an in-memory list of cache items owned by this instance. Get first drops expired entries. It
' then reuses the matching entry with the latest expiry, or else queries the database, trims the
' rows to a configured limit and stores the new item. Save and Delete run their procedure once,
' then call the matching CacheExpiry routine whether or not the write succeeded. Every method
' records its outcome and timing through Finalise and brackets its work with the hourglass
' callbacks on APSV.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.Issue
Public Class API
    ''' <summary>
    ''' Server, database, user name and password given to the constructor; each call opens its own
    ''' connection with them and closes it before returning.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Items are added only after a successful fill in Get and removed only by the purge loop at
    ''' the top of Get, so expired items stay here until the next Get.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Issue"
    ''' <summary>
    ''' True only when exactly one cached item has this CacheItemID; no match, or two items with the
    ''' same ID, gives False. The ID is the tick count stamped when the item was loaded.
    ''' </summary>
    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property
    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub
    ''' <summary>
    ''' Returns an unexpired cached result whose IssueID passes ExactMatch against the argument, or
    ''' loads a new one; a Nothing IssueID is handed as it is to both the new CacheItem and
    ''' ExactMatch.
    ''' </summary>
    Public Function [Get](Optional ByVal IssueID As Integer? = Nothing) As CacheItem
        Dim item As Silos.Issue.CacheItem = New Silos.Issue.CacheItem(IssueID)
        item.ProcName = "usp_GetIssue"
        item.RootName = "Issue"
        item.RootDisplayName = "Issue"
        Dim webUserName As String = Nothing
        ' Updated on every call, cache hits included.
        LastActivityDateTime = Date.Now
        Try
            'purge expired cache items
            For intPurge As Integer = 1 To CacheItemList.Count
                Dim oResult As CacheItem = Nothing
                ' The loop bound is read once, so with 5 items exactly 5 takes are made. Because
                ' the default backing store of BlockingCollection is a FIFO queue, re-added items
                ' go to the back and are not taken twice. An item whose expiry equals now is
                ' dropped.
                If CacheItemList.TryTake(oResult) AndAlso oResult.ExpiryDateTime > Date.Now Then CacheItemList.Add(oResult)
            Next

            ' Newest expiry first, so if two entries match, the most recently stored one wins.
            ' Both branches stop at the first item whose IssueID passes ExactMatch.
            For Each oResult As CacheItem In CacheItemList.OrderByDescending(Function(l) l.ExpiryDateTime)
                If oResult.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(oResult.IssueID, IssueID) Then
                        item = oResult
                        Exit For
                    End If
                Else
                    If Not GeneralHelpers.ExactMatch(oResult.IssueID, IssueID) Then Continue For
                    item = oResult
                    Exit For
                End If
            Next
            ' MasterData is still Nothing only when no cached item matched, so this is the
            ' cache-miss path; the fresh item takes its timeout, expiry minutes and row limit from
            ' the data layer settings.
            If item.MasterData Is Nothing Then
                ' This tick count is the ID that CacheExists looks up.
                item.CacheItemID = Date.Now.Ticks
                item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2142)
                item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2142)
                item.MaxRows = APSV.DataLayer.GetMaxRows(2142)

                Dim conn As New Connection
                Dim SQLCmd As SqlClient.SqlCommand
                Dim SQLDA As New SqlClient.SqlDataAdapter
                Dim DT As New DataTable
                Dim lngStartTicks As Long = Date.Now.Ticks
                item.Parameters = item.SQLParameters

                Try
                    ' Shown only on a cache miss; the outer Finally hides it on every path.
                    APSV.ShowDALHourGlass?.Invoke()

                    ' A failed open is turned into an exception so it is reported through the same
                    ' Finalise call as query errors.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    SQLCmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = item.QueryTimeout, .CommandText = item.ProcName}
                    SQLCmd.Parameters.AddRange(item.SQLParameters.ToArray)
                    SQLDA.SelectCommand = SQLCmd
                    ' BeginLoadData suspends notifications and constraint checks while Fill loads
                    ' rows; EndLoadData restores them.
                    DT.BeginLoadData()
                    SQLDA.Fill(DT)
                    DT.EndLoadData()
                    Dim intRows As Integer = DT.Rows.Count
                    ' Same limit as above: with MaxRows 500 and 620 rows, 500 are kept and
                    ' IsMaxRows is set. A MaxRows of 0 keeps an empty table with the same columns.
                    If intRows > item.MaxRows Then
                        item.IsMaxRows = True
                        DT = If(item.MaxRows <= 0, DT.Clone(), DT.AsEnumerable().Take(item.MaxRows).CopyToDataTable)
                    End If
                    item.MasterData = DT
                    ' Added before Finalise and only after the fill and trim succeeded; a failed
                    ' query leaves nothing cached, so the next call queries again.
                    CacheItemList.Add(item)

                    item.Finalise(webUserName, lngStartTicks)
                Catch sqlEx As SqlClient.SqlException
                    ' SQL errors and other errors go into different Finalise argument slots;
                    ' neither is rethrown, so callers read Success instead of catching.
                    item.Finalise(webUserName, lngStartTicks, , , sqlEx)
                Catch ex As Exception
                    item.Finalise(webUserName, lngStartTicks, , ex)
                Finally
                    ' Runs on success and failure alike, so the connection and adapter are
                    ' released either way.
                    conn.CloseConn()
                    conn.Dispose()
                    SQLDA.Dispose()
                End Try

                ' A failed load returns here, without the max-rows callback.
                If Not item.Success Then Return item
            End If

            ' An item trimmed when stored raises this callback again on every later cache hit.
            If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)

            Return item
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
    ''' <summary>
    ''' Runs usp_SaveIssue with the six values and returns a ProcResult whose ReturnValue is the
    ''' IssueID the procedure writes back.
    ''' </summary>
    Public Function Save(ByVal ActionPriorityID As Integer?, ByVal DueDate As Date?, ByVal IssueDetails As String, ByVal IssueID As Integer?, ByVal IssueTitle As String, ByVal MachineID As Integer?) As ProcResult
        Dim Parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing
        LastActivityDateTime = Date.Now
        Try
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("ActionPriorityID", SqlDbType.Int, ParameterDirection.Input, ActionPriorityID))
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("DueDate", SqlDbType.Date, ParameterDirection.Input, DueDate))
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("IssueDetails", SqlDbType.VarChar, ParameterDirection.Input, IssueDetails))
            ' InputOutput so the procedure can write the record's ID back; it is read after
            ' execution.
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("IssueID", SqlDbType.Int, ParameterDirection.InputOutput, IssueID))
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("IssueTitle", SqlDbType.VarChar, ParameterDirection.Input, IssueTitle))
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
            Dim procResult As New ProcResult With {.ProcName = "usp_SaveIssue", .RootName = "Issue", .Parameters = Parameters, .ProcType = Constants.Enums.ProcType.SAVE}
            APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim SQLCmd As SqlClient.SqlCommand
            Dim lngStartTicks As Long = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                SQLCmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2144), .CommandText = procResult.ProcName}
                SQLCmd.Parameters.AddRange(Parameters.ToArray)
                SQLCmd.ExecuteNonQuery()
                ' Read by the name with an @ prefix, so CreateParameter must produce that name or
                ' the lookup throws. A DBNull result becomes an error result rather than a
                ' ReturnValue of Nothing.
                If SQLCmd.Parameters("@IssueID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for IssueID")
                Else
                    procResult.ReturnValue = DirectCast(SQLCmd.Parameters("@IssueID").Value, Integer?)
                End If
                procResult.Finalise(webUserName, lngStartTicks)
            Catch sqlEx As SqlClient.SqlException
                procResult.Finalise(webUserName, lngStartTicks, , , sqlEx)
            Catch ex As Exception
                procResult.Finalise(webUserName, lngStartTicks, , ex)
            Finally
                ' Runs after both success and failure, before the connection is closed.
                CacheExpiry.ExpireSaveRelatedCache()
                conn.CloseConn()
                conn.Dispose()
            End Try
            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
    ''' <summary>
    ''' Runs usp_DeleteIssue for IssueID with the same open, execute, Finalise and cache-expiry
    ''' sequence as Save, but reads nothing back.
    ''' </summary>
    Public Function Delete(ByVal IssueID As Integer?) As ProcResult
        Dim Parameters As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing
        LastActivityDateTime = Date.Now
        Try
            Parameters.Add(Helpers.ParameterHelper.CreateParameter("IssueID", SqlDbType.Int, ParameterDirection.Input, IssueID))
            Dim procResult As New ProcResult With {.ProcName = "usp_DeleteIssue", .RootName = "Issue", .Parameters = Parameters, .ProcType = Constants.Enums.ProcType.DELETE}
            APSV.ShowDALHourGlass?.Invoke()
            Dim conn As New Connection
            Dim SQLCmd As SqlClient.SqlCommand
            Dim lngStartTicks As Long = Date.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                SQLCmd = New SqlClient.SqlCommand() With {.Connection = conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2139), .CommandText = procResult.ProcName}
                SQLCmd.Parameters.AddRange(Parameters.ToArray)
                SQLCmd.ExecuteNonQuery()
                procResult.Finalise(webUserName, lngStartTicks)
            Catch sqlEx As SqlClient.SqlException
                procResult.Finalise(webUserName, lngStartTicks, , , sqlEx)
            Catch ex As Exception
                procResult.Finalise(webUserName, lngStartTicks, , ex)
            Finally
                CacheExpiry.ExpireDeleteRelatedCache()
                conn.CloseConn()
                conn.Dispose()
            End Try
            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class
End Namespace
