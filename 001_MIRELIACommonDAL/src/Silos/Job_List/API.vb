' Serves Job_List query results from an in-memory cache, and queries the database only when no
' cached entry can answer the request. Get drops expired entries from the shared CacheItemList,
' then searches the rest, newest first, for one whose stored filters cover the request. On a miss
' it runs the stored procedure, caps the rows at the configured maximum and caches the new entry.
' Either way the chosen entry goes through CacheItem.ApplyLinq, which returns a filtered copy, so
' callers never hold the cached table itself.
Imports System.Data.SqlClient
Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.Job_List
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' BlockingCollection defaults to a ConcurrentQueue, so TryTake removes the oldest-added entry
    ''' and Add appends at the end.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Job_List"

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' True only when exactly one cached entry has this ID; no match or duplicate matches both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
        End Get
    End Property

    ''' <summary>
    ''' A filter left as Nothing means no filter on that column.
    ''' </summary>
    Public Function [Get](Optional FromDate As Date? = Nothing, Optional ToDate As Date? = Nothing, Optional ClientID As Integer? = Nothing, Optional JobNumber As Integer? = Nothing, Optional JobStatusID As Integer? = Nothing, Optional JobTypeID As Integer? = Nothing, Optional MachineID As Integer? = Nothing, Optional MainRegionID As Integer? = Nothing, Optional MinEngineerUID As Integer? = Nothing) As CacheItem

        Dim cacheItemFound As New CacheItem(FromDate, ToDate, ClientID, JobNumber, JobStatusID, JobTypeID, MachineID, MainRegionID, MinEngineerUID)
        '250313 v4312 added
        cacheItemFound.ProcName = "usp_GetJob_List"
        cacheItemFound.RootName = "Job_List"
        cacheItemFound.RootDisplayName = "Job_List"
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now
        Try
            ' The bound is read once, so each entry present at the start is taken once: an
            ' unexpired entry goes back at the end of the queue and an expired one is dropped.
            ' Example: three entries with one expired leave two, in their old order.
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Now Then CacheItemList.Add(item)
            Next
            'Loop through newest to oldest and take first (100) match being mindful of IsMaxRows and dates AND different filter values
            ' ...last match below will be the oldest
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A truncated entry holds only MaxRows rows, so it is reused only when all nine
                ' filters match exactly.
                If item.IsMaxRows = True Then
                    If GeneralHelpers.ExactMatch(item.FromDate, FromDate) AndAlso GeneralHelpers.ExactMatch(item.ToDate, ToDate) AndAlso GeneralHelpers.ExactMatch(item.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(item.JobNumber, JobNumber) AndAlso GeneralHelpers.ExactMatch(item.JobStatusID, JobStatusID) AndAlso GeneralHelpers.ExactMatch(item.JobTypeID, JobTypeID) AndAlso GeneralHelpers.ExactMatch(item.MachineID, MachineID) AndAlso GeneralHelpers.ExactMatch(item.MainRegionID, MainRegionID) AndAlso GeneralHelpers.ExactMatch(item.MinEngineerUID, MinEngineerUID) Then
                        cacheItemFound = item
                        Exit For
                    End If
                Else
                    ' FromDate, ToDate and JobStatusID must always match exactly, because
                    ' ApplyLinq does not filter on them.
                    If Not GeneralHelpers.ExactMatch(item.FromDate, FromDate) Then
                        Continue For

                    ElseIf Not GeneralHelpers.ExactMatch(item.ToDate, ToDate) Then
                        Continue For

                    ElseIf item.ClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        ' ApplyLinq applies the other six filters again, so an entry loaded with
                        ' Nothing for one of them is accepted for any requested value. Example: a
                        ' cached ClientID of Nothing with a requested 5 is reused and narrowed to
                        ' client 5, while a cached 5 with a requested 7 is skipped.
                        Continue For

                    ElseIf item.JobNumber IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.JobNumber, JobNumber) Then
                        Continue For

                    ElseIf Not GeneralHelpers.ExactMatch(item.JobStatusID, JobStatusID) Then
                        Continue For

                    ElseIf item.JobTypeID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.JobTypeID, JobTypeID) Then
                        Continue For

                    ElseIf item.MachineID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.MachineID, MachineID) Then
                        Continue For

                    ElseIf item.MainRegionID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.MainRegionID, MainRegionID) Then
                        Continue For

                    ElseIf item.MinEngineerUID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(item.MinEngineerUID, MinEngineerUID) Then
                        Continue For

                    Else
                        cacheItemFound = item
                        Exit For

                    End If
                End If
            Next
            ' Still Nothing only when no cached entry was accepted.
            If cacheItemFound.MasterData Is Nothing Then
                'Start _w_SQL_Database_Cache (db)
                cacheItemFound.CacheItemID = DateTime.Now.Ticks
                cacheItemFound.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15138)
                cacheItemFound.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15138)
                cacheItemFound.MaxRows = APSV.DataLayer.GetMaxRows(15138)
                Dim conn As New Framework.Connection
                Dim sqlCmd As SqlCommand
                Dim sqlDataAdapt As New SqlDataAdapter
                Dim DAT As New DataTable

                Dim StartDateTime As Long = Now.Ticks
                ' SQLParameters builds new objects on every read, so the command below gets its
                ' own set; a SqlParameter can belong to only one parameter collection at a time.
                cacheItemFound.Parameters = cacheItemFound.SQLParameters
                Try
                    ' Shown only on this database path, but hidden in the outer Finally on every
                    ' return.
                    APSV.ShowDALHourGlass?.Invoke()
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        sqlCmd = New SqlCommand With {
                    .Connection = conn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = cacheItemFound.QueryTimeout,
                    .CommandText = cacheItemFound.ProcName
                }
                        sqlCmd.Parameters.AddRange(cacheItemFound.SQLParameters.ToArray)
                        sqlDataAdapt.SelectCommand = sqlCmd
                        DAT.BeginLoadData()
                        sqlDataAdapt.Fill(DAT)
                        DAT.EndLoadData()
                        Dim RowCount = DAT.Rows.Count
                        ' Example: with MaxRows 100 and 150 rows returned, the first 100 are kept
                        ' and IsMaxRows is set. With MaxRows 0, Clone keeps just the columns,
                        ' since CopyToDataTable throws on an empty sequence.
                        If RowCount > cacheItemFound.MaxRows Then
                            cacheItemFound.IsMaxRows = True
                            DAT = If(CType(cacheItemFound.MaxRows, Integer) = 0, DAT.Clone(), DAT.AsEnumerable.Take(CType(cacheItemFound.MaxRows, Integer)).CopyToDataTable)
                        End If
                        cacheItemFound.MasterData = DAT
                        ' Only an entry whose fill completed is added to the list, so failed
                        ' queries are not cached.
                        CacheItemList.Add(cacheItemFound)
                        cacheItemFound.Finalise(webUserName, StartDateTime)
                    Else
                        ' Turns a failed open into an exception so the generic Catch passes it to
                        ' Finalise.
                        Throw New Exception(conn.ConnectionError)
                    End If
                Catch sqlerr As SqlException
                    ' Neither Catch rethrows, so failure reaches the caller only through the
                    ' returned item.
                    cacheItemFound.Finalise(webUserName, StartDateTime, Nothing, Nothing, sqlerr)
                Catch exp As Exception
                    cacheItemFound.Finalise(webUserName, StartDateTime, Nothing, exp)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    sqlDataAdapt.Dispose()
                End Try
                'End _w_SQL_Database_Cache
                If cacheItemFound.Success = False Then
                    'nothing passed to be displayed, so return...
                    Return cacheItemFound
                End If
            End If
            ' Runs for cached and freshly loaded truncated entries alike.
            If cacheItemFound.IsMaxRows Then
                APSV.HandleDALIsMaxRows?.Invoke(cacheItemFound)
            End If
            'ApplyLinq trims the cacheItem.MasterData (a fresh copy of the above cacheItem)
            Return cacheItemFound.ApplyLinq(ClientID, JobNumber, JobTypeID, MachineID, MainRegionID, MinEngineerUID
            )
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
