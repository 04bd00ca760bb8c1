' Fetches a filtered issue list through usp_GetIssue_List, with an in-memory cache in front of the
' database. Get first drops expired cache items, then looks for a cached result that can answer
' the request. Only when none is found does it query the database, trim the rows to a maximum and
' store the result. Either way the final filtering is done by CacheItem.ApplyLinq on the cached
' table, so one broader cached result can serve narrower requests.
Imports System.Data
Imports System.Data.SqlClient
Imports MIRELIA.Common.Helpers

Namespace Silos.Issue_List
    Public Class API

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

        ''' <summary>
        ''' Pruning takes items out and adds them back, which changes the collection's order, so the
        ''' lookup sorts by expiry instead of relying on that order.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Issue_List"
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
        ''' FilterIssueStatusID is the only argument not passed to ApplyLinq, so it always has to
        ''' match the cached item itself.
        ''' </summary>
        Public Function [Get](
Optional ByVal ActionPriorityID As Integer? = Nothing,
Optional ByVal ClientID As Integer? = Nothing,
Optional ByVal IssueNumber As Integer? = Nothing,
Optional ByVal JobID As Integer? = Nothing,
Optional ByVal MachineID As Integer? = Nothing,
Optional ByVal RegionID As Integer? = Nothing,
Optional ByVal FilterIssueStatusID As Integer? = Nothing) As CacheItem

            ' Starts with no MasterData; if no cached match replaces it below, this is the item
            ' that gets loaded and cached.
            Dim cacheItem As New CacheItem(
    ActionPriorityID,
    ClientID,
    IssueNumber,
    JobID,
    MachineID,
    RegionID,
    FilterIssueStatusID)
            cacheItem.ProcName = "usp_GetIssue_List"
            cacheItem.RootName = "Issue_List"
            cacheItem.RootDisplayName = "Issue_List"

            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = DateTime.Now

            Try

                '** remove any expired cache items
                For i As Integer = 1 To CacheItemList.Count
                    Dim takenItem As CacheItem = Nothing
                    ' Runs once for each item counted at the start: each item is taken out and put
                    ' back only if its expiry is still in the future, so expired items drop out.
                    If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
                Next

                '** look for a matching cache item 
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)

                    ' A truncated result holds only the first MaxRows rows, so narrowing it on the
                    ' client could miss rows; every argument, nulls included, must pass ExactMatch
                    ' against the stored one.
                    If item.IsMaxRows Then '** when data has been truncated, must match on the parameters that make the SQL call, client side parameters not reliable
                        If GeneralHelpers.ExactMatch(item.ActionPriorityID, ActionPriorityID) _
 AndAlso GeneralHelpers.ExactMatch(item.ClientID, ClientID) _
 AndAlso GeneralHelpers.ExactMatch(item.IssueNumber, IssueNumber) _
 AndAlso GeneralHelpers.ExactMatch(item.JobID, JobID) _
 AndAlso GeneralHelpers.ExactMatch(item.MachineID, MachineID) _
 AndAlso GeneralHelpers.ExactMatch(item.RegionID, RegionID) _
 AndAlso GeneralHelpers.ExactMatch(item.FilterIssueStatusID, FilterIssueStatusID) _
 Then
                            cacheItem = item
                            Exit For
                        End If

                    Else '** only apply those parameters that are safe
                        ' A filter the cached item was loaded without lets it serve any request
                        ' for that field, since ApplyLinq narrows it afterwards. A filter it was
                        ' loaded with must match. Example: an item cached with ClientID 5 and no
                        ' MachineID can serve a request for ClientID 5 and MachineID 9, with the
                        ' machine filter applied later.
                        If item.ActionPriorityID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ActionPriorityID, ActionPriorityID) Then Continue For
                        If item.ClientID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then Continue For
                        If item.IssueNumber.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.IssueNumber, IssueNumber) Then Continue For
                        If item.JobID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.JobID, JobID) Then Continue For
                        If item.MachineID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.MachineID, MachineID) Then Continue For
                        If item.RegionID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.RegionID, RegionID) Then Continue For
                        ' Checked even when the cached item has no value, because this filter is
                        ' not passed to ApplyLinq and so cannot be applied afterwards.
                        If Not GeneralHelpers.ExactMatch(item.FilterIssueStatusID, FilterIssueStatusID) Then Continue For
                        cacheItem = item
                        Exit For
                    End If

                Next

                ' Cached items are added only after MasterData is set, so Nothing here means no
                ' usable match was found and the database must be queried.
                If cacheItem.MasterData Is Nothing Then

                    ' The load time in ticks becomes the item's ID, the key that CacheExists looks
                    ' up.
                    cacheItem.CacheItemID = DateTime.Now.Ticks
                    cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15136)
                    cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15136)
                    cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(15136)

                    Dim conn As New DAL.Framework.Connection
                    Dim cmd As SqlCommand
                    Dim adp As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim ticks As Long = DateTime.Now.Ticks

                    cacheItem.Parameters = cacheItem.SQLParameters

                    Try

                        '** open the connection
                        APSV.ShowDALHourGlass?.Invoke()
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

                        '** create the command object
                        cmd = New SqlCommand With {
            .Connection = conn.Conn,
            .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = cacheItem.QueryTimeout,
            .CommandText = cacheItem.ProcName}
                        cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                        '** assign to the data adapter
                        adp.SelectCommand = cmd

                        '** get the data
                        dt.BeginLoadData()
                        adp.Fill(dt)
                        dt.EndLoadData()

                        Dim rowsRead = dt.Rows.Count
                        ' Example: with MaxRows 500 and 650 rows read, IsMaxRows is set and only
                        ' the first 500 rows are kept. A MaxRows of 0 or less keeps the columns
                        ' with no rows, since Clone copies structure only.
                        If rowsRead > cacheItem.MaxRows Then
                            '** result sets greater than the default max rows will cause performance issues
                            '** and will probably be too large to be practical for an Android client to display
                            cacheItem.IsMaxRows = True
                            '** crop the DataTable down to row number equal to max rows
                            dt = If(cacheItem.MaxRows <= 0, dt.Clone(), dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable)
                        End If

                        cacheItem.MasterData = dt

                        '** add to the cache
                        CacheItemList.Add(cacheItem)

                        ' The item is added to the cache before Finalise, and a failed load never
                        ' reaches the Add, so only fetches that succeeded are cached.
                        cacheItem.Finalise(webUserName, ticks)

                    Catch sqEx As SqlException
                        cacheItem.Finalise(webUserName, ticks, , , sqEx)
                    Catch ex As Exception
                        cacheItem.Finalise(webUserName, ticks, , ex)
                    Finally
                        '* release connections, adapters etc
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adp.Dispose()

                    End Try

                    ' On failure the item is returned at once without filtering, skipping both the
                    ' max-rows handler and ApplyLinq.
                    If Not cacheItem.Success Then Return cacheItem

                End If

                ' Raised for cache hits as well as fresh loads whenever the result in use was
                ' truncated, so the caller hears about every cut-down list.
                If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)

                '** apply client side or linq parameters
                Return cacheItem.ApplyLinq(
 ActionPriorityID,
 ClientID,
 IssueNumber,
 JobID,
 MachineID,
 RegionID)

            Finally

                ' Runs on cache hits too, where the hourglass was never shown, and on the early
                ' failure return.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

    End Class
    Public Class CacheExpiry
    End Class

End Namespace
