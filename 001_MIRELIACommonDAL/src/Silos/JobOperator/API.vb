' Reads, saves and deletes job operator rows through stored procedures, using a connection opened
' from the credentials given to the constructor. Get first drops expired entries from
' CacheItemList. It then reuses the entry with the latest expiry whose JobID matches, and only
' queries the database when no entry matches, truncating and caching the fresh table. Save and
' Delete run their procedures and then always call CacheExpiry, which clears the shared
' JobOperator list so the next Get requeries. Each public method first stamps
' APSV.LastActivityDateTime and hides the hourglass on exit; errors raised while opening the
' connection or running the procedure are passed to Finalise on the returned object rather than
' thrown.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.JobOperator

Public Class API

#Region "ctor"
Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
End Sub
#End Region

#Region "Cache"
Private Readonly _appDbCredentials As AppDBCredentials
''' <summary>
''' Pool of cached Get results that Get prunes and searches and that CacheExpiry clears. A
''' BlockingCollection created without a backing collection uses a FIFO queue, which the pruning
''' loop depends on.
''' </summary>
Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
Friend Property CacheName As String = "JobOperator"
''' <summary>
''' True only when exactly one cached entry carries the ID; an ID found on two entries gives False.
''' </summary>
Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
End Property
#End Region

#Region "Get"
''' <summary>
''' A result taken from the list is the cached instance itself, so every caller that gets a cache
''' hit receives the same object.
''' </summary>
Public Function [Get](
    Optional ByVal JobID As Integer? = Nothing) _
As CacheItem

    Const procName = "usp_GetJobOperator"

    Dim result As New CacheItem(JobID)
    result.ProcName = procName
    result.RootName = "JobOperator"
    result.RootDisplayName = "JobOperator"

    Dim webUserName As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now  ' compare any operation to this value in the Autlogout timer

    Try

        ' clean up
        For i As Integer = 1 To CacheItemList.Count
            Dim takenItem As CacheItem = Nothing
            ' Each pass takes one entry from the front of the queue and re-adds it at the back
            ' only if it has not expired, so after Count passes every original entry has been
            ' checked once.
            If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
        Next

        ' now search whats left
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
            ' Entries are tried in order of latest expiry first; both branches reuse an entry only
            ' when ExactMatch holds for its JobID, so truncated and full entries are matched the
            ' same way.
            If item.IsMaxRows Then
                If item.JobID.ExactMatch(JobID) Then
                    result = item
                    Exit For
                End If
            Else
                If Not item.JobID.ExactMatch(JobID) Then
                    Continue For
                End If
                result = item
                Exit For
            End If
        Next

        ' MasterData is still Nothing only when no cached entry was picked, because entries join
        ' the list only after their table is set.
        If result.MasterData Is Nothing Then

            ' The tick count becomes the entry's ID, which CacheExists looks up; the timeout,
            ' expiry and row limit are all read under the same settings key.
            result.CacheItemID = DateTime.Now.Ticks
            result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2275)
            result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2275)
            result.MaxRows = APSV.DataLayer.GetMaxRows(2275)

            Using conn As New Connection,
                da As New Data.SqlClient.SqlDataAdapter

                Dim proc As System.Data.SqlClient.SqlCommand
                Dim dt As New Data.DataTable

                Dim executionStart As Long = DateTime.Now.Ticks
                ' SQLParameters builds new SqlParameter objects on each read, so the list kept in
                ' Parameters and the set added to the command are separate instances; a
                ' SqlParameter already in one command's collection cannot be added to another.
                result.Parameters = result.SQLParameters
                Try

                    APSV.ShowDALHourGlass?.Invoke()
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    proc = New Data.SqlClient.SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = Data.CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                    }

                    proc.Parameters.AddRange(result.SQLParameters.ToArray)
                    da.SelectCommand = proc
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    ' A Nothing MaxRows makes this comparison Nothing, which If treats as False,
                    ' so no limit applies. Example: with MaxRows 100 and 250 rows returned, the
                    ' first 100 are kept and IsMaxRows is set.
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        ' A limit of zero or less keeps the columns but no rows through Clone,
                        ' since CopyToDataTable throws on an empty sequence.
                        dt = If(result.MaxRows.Value <= 0, dt.Clone(), dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable)
                    End If

                    result.MasterData = dt
                    ' The entry is cached only after Fill succeeds, so a failed query adds nothing
                    ' to the list.
                    CacheItemList.Add(result)

                    result.Finalise(webUserName, executionStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SqlException goes to the fifth Finalise argument and any other exception to
                    ' the fourth.
                    result.Finalise(webUserName, executionStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, executionStart, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                End Try
            End Using
            ' check for abort
            If Not result.Success Then
                ' A failed query returns here, before the max-rows handler runs.
                Return result
            End If
        End If

        If result.IsMaxRows Then
            ' Runs for cached truncated entries as well as for fresh ones, each time such a result
            ' is returned.
            APSV.HandleDALIsMaxRows?.Invoke(result)
        End If

        Return result

    Finally
        ' Runs on every exit, including cache hits where ShowDALHourGlass was never called.
        APSV.HideDALHourGlass?.Invoke()
    End Try

End Function
#End Region

#Region "Save"
''' <summary>
''' The OperatorID the procedure writes back is returned in ReturnValue.
''' </summary>
Public Function Save(
    ByVal JobID As Integer?,
    ByVal OperatorID As Integer?,
    ByVal OperatorName As String) _
As ProcResult

    Dim params As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now  ' compare any operation to this value in the Autlogout timer

    Try

        params.Add(ParameterHelper.CreateParameter("JobID", System.Data.SqlDbType.Int, Data.ParameterDirection.Input, JobID))
        ' InputOutput so that the procedure can send back an OperatorID, which is read after
        ' execution.
        params.Add(ParameterHelper.CreateParameter("OperatorID", System.Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, OperatorID))
        params.Add(ParameterHelper.CreateParameter("OperatorName", System.Data.SqlDbType.VarChar, Data.ParameterDirection.Input, OperatorName))

        Dim result As New ProcResult With {
            .ProcName = "usp_SaveJobOperator",
            .RootName = "JobOperator",
            .Parameters = params,
            .ProcType = Constants.Enums.ProcType.SAVE
        }

        ' Shown before the connection opens; the outer Finally hides it even if opening fails.
        APSV.ShowDALHourGlass?.Invoke()

        Using conn As New Connection
            Dim proc As SqlClient.SqlCommand
            Dim executionStart As Long = DateTime.Now.Ticks
            Try

                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                proc = New SqlClient.SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = Data.CommandType.StoredProcedure,
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2277),
                    .CommandText = result.ProcName
                }
                proc.Parameters.AddRange(params.ToArray)
                proc.ExecuteNonQuery()
                ' A DBNull output counts as failure: the thrown exception reaches the general
                ' catch and is recorded through Finalise.
                If proc.Parameters("@OperatorID").Value Is DBNull.Value Then
                    Throw New Exception("No value was returned for OperatorID")
                Else
                    result.ReturnValue = proc.Parameters("@OperatorID").Value
                End If

                result.Finalise(webUserName, executionStart, Nothing, Nothing, Nothing, False)

            Catch ex As SqlClient.SqlException
                result.Finalise(webUserName, executionStart, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, executionStart, Nothing, ex, Nothing, False)
            Finally
                ' always expire related caches take note on what to expire on a save
                CacheExpiry.ExpireSaveRelatedCache()
                conn?.CloseConn()
            End Try
        End Using
        Return result
    Finally
        APSV.HideDALHourGlass?.Invoke()
    End Try
End Function
#End Region

#Region "Delete"
''' <summary>
''' Nothing is read back, so success depends only on the procedure raising no exception.
''' </summary>
Public Function Delete(
    ByVal OperatorID As Integer?) _
As ProcResult

    Dim params As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now  ' compare any operation to this value in the Autlogout timer

    Try

        params.Add(ParameterHelper.CreateParameter("OperatorID", System.Data.SqlDbType.Int, Data.ParameterDirection.Input, OperatorID))
        Dim result As New ProcResult With {
            .ProcName = "usp_DeleteJobOperator",
            .RootName = "JobOperator",
            .Parameters = params,
            .ProcType = Constants.Enums.ProcType.DELETE
        }

        APSV.ShowDALHourGlass?.Invoke()

        Using conn As New Connection
            Dim proc As SqlClient.SqlCommand
            Dim executionStart As Long = DateTime.Now.Ticks
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(conn.ConnectionError)
                End If
                proc = New SqlClient.SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = Data.CommandType.StoredProcedure,
                    .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2273),
                    .CommandText = result.ProcName
                }
                proc.Parameters.AddRange(params.ToArray)
                proc.ExecuteNonQuery()

                result.Finalise(webUserName, executionStart, Nothing, Nothing, Nothing, False)

            Catch ex As SqlClient.SqlException
                result.Finalise(webUserName, executionStart, Nothing, Nothing, ex, False)
            Catch ex As Exception
                result.Finalise(webUserName, executionStart, Nothing, ex, Nothing, False)
            Finally
                ' Clears the shared JobOperator cache whether or not the delete succeeded, so
                ' later Get calls requery.
                CacheExpiry.ExpireDeleteRelatedCache()
                conn?.CloseConn()
            End Try
        End Using
        Return result
    Finally
        APSV.HideDALHourGlass?.Invoke()
    End Try
End Function
#End Region

End Class

End Namespace
