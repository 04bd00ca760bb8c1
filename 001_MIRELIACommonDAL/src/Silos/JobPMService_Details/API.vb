' Serves job PM service detail rows filtered by JobID, PMLineID and PMSectionID, following the
' same prune, fetch, truncate and cache path as the JobOperator Get but with three filters. A full
' cached table whose filters were partly left Nothing can answer any request that agrees on the
' filters it did set. Only when no entry fits does Get run the procedure and cache the new table.
' Whichever table is chosen, it is passed through ApplyLinq with the requested filters before it
' is returned.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.JobPMService_Details

Public Class API

#Region "ctor"
Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
End Sub
#End Region

#Region "Cache"
Private Readonly _appDbCredentials As AppDBCredentials
Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
Friend Property CacheName As String = "JobPMService_Details"
Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
End Property
#End Region

#Region "Get"
Public Function [Get](
    Optional ByVal JobID As Integer? = Nothing,
    Optional ByVal PMLineID As Integer? = Nothing,
    Optional ByVal PMSectionID As Integer? = Nothing) _
As CacheItem

    Const procName = "usp_GetJobPMService_Details"

    ' The new item carries the requested filters and is used only if no cached entry fits.
    Dim result As New CacheItem(JobID, PMLineID, PMSectionID)
    result.ProcName = procName
    result.RootName = "JobPMService_Details"
    result.RootDisplayName = "JobPMService_Details"

    Dim webUserName As String = Nothing

    APSV.LastActivityDateTime = DateTime.Now  ' compare any operation to this value in the Autlogout timer

    Try

        ' clean up
        For i As Integer = 1 To CacheItemList.Count
            Dim taken As CacheItem = Nothing
            ' Pruning pass: each entry is taken once and re-added only while it has not expired.
            If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
        Next

        ' now search whats left
        For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
            ' A truncated entry may lack rows another filter needs, so it is reused only when all
            ' three filters match.
            If item.IsMaxRows Then
                If item.JobID.ExactMatch(JobID) AndAlso
                            item.PMLineID.ExactMatch(PMLineID) AndAlso
                            item.PMSectionID.ExactMatch(PMSectionID) Then
                    result = item
                    Exit For
                End If
            Else
                ' For a full entry, a filter left Nothing acts as a wildcard. Example: an entry
                ' cached for JobID 5 with no PMLineID is reused for a request for JobID 5 and
                ' PMLineID 2, and ApplyLinq then receives the requested filters.
                If item.JobID.HasValue AndAlso
                            Not item.JobID.ExactMatch(JobID) Then
                    Continue For
                End If
                If item.PMLineID.HasValue AndAlso
                            Not item.PMLineID.ExactMatch(PMLineID) Then
                    Continue For
                End If
                If item.PMSectionID.HasValue AndAlso
                            Not item.PMSectionID.ExactMatch(PMSectionID) Then
                    Continue For
                End If
                result = item
                Exit For
            End If
        Next

        If result.MasterData Is Nothing Then

            result.CacheItemID = DateTime.Now.Ticks
            result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2308)
            result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2308)
            result.MaxRows = APSV.DataLayer.GetMaxRows(2308)

            Using conn As New Connection,
                da As New Data.SqlClient.SqlDataAdapter

                Dim proc As System.Data.SqlClient.SqlCommand
                Dim dt As New Data.DataTable

                Dim executionStart As Long = DateTime.Now.Ticks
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

                    ' Same limit rule as the JobOperator Get: a Nothing MaxRows means no limit,
                    ' and zero or less keeps only the columns.
                    If dt.Rows.Count > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = If(result.MaxRows.Value <= 0, dt.Clone(), dt.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable)
                    End If

                    result.MasterData = dt
                    CacheItemList.Add(result)

                    result.Finalise(webUserName, executionStart, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    result.Finalise(webUserName, executionStart, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(webUserName, executionStart, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                End Try
            End Using
            ' check for abort
            If Not result.Success Then
                Return result
            End If
        End If

        If result.IsMaxRows Then
            APSV.HandleDALIsMaxRows?.Invoke(result)
        End If

        ' Cache hits and fresh results both pass through ApplyLinq with the caller's filters; a
        ' failed query has already returned before this point.
        Return result.ApplyLinq(JobID, PMLineID, PMSectionID)

    Finally
        APSV.HideDALHourGlass?.Invoke()
    End Try

End Function
#End Region

End Class

End Namespace
