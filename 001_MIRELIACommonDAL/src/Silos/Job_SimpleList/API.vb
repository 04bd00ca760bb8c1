' Returns the simple job list for optional client, open-only and machine filters, reusing cached
' results where it can. Get first drops expired entries from CacheItemList, then looks for a
' cached item able to answer the request; failing that, it loads usp_GetJob_SimpleList into a
' DataTable, caps it at MaxRows and caches it. Every answer passes through ApplyLinq with the same
' filters, so an item loaded with fewer filters can serve a narrower request.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.Job_SimpleList

    Public Class API

#Region " Constructors "

        Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Variables & Properties"

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "Job_SimpleList"

        Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region "Get Method"

        ''' <summary>
        ''' [Job_SimpleList] list
        ''' </summary>
        ''' <param name="ClientID">[Client_ID]</param>
        Public Function [Get](Optional ClientID? As Integer = Nothing, Optional IsNotClosed As Boolean = False, Optional MachineID? As Integer = Nothing) As CacheItem
            'Cache setup & retrieval
            Dim item As New CacheItem(ClientID, IsNotClosed, MachineID) With {
                .ProcName = "usp_GetJob_SimpleList",
                .RootName = "Job_SimpleList",
                .RootDisplayName = "Job_SimpleList"
            }

            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            ' Only a cache miss shows the hourglass, but this Finally hides it on every call.
            Try
                'Clear down expired cache
                For cacheItemIndex As Integer = 1 To CacheItemList.Count
                    ' The loop bound is read once, and the default BlockingCollection queue takes
                    ' from the front and adds at the back, so each item is visited once: with 3
                    ' items, one expired, 3 are taken and 2 put back.
                    Dim temp As CacheItem = Nothing
                    If CacheItemList.TryTake(temp) AndAlso temp.ExpiryDateTime > Date.Now Then CacheItemList.Add(temp)
                Next

                ' Latest expiry first, so the most recently loaded matching item wins.
                For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' A truncated item may lack rows another filter needs, so it is reused only
                    ' when ExactMatch accepts all three filters.
                    If cachedItem.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) AndAlso GeneralHelpers.ExactMatch(cachedItem.IsNotClosed, IsNotClosed) AndAlso GeneralHelpers.ExactMatch(cachedItem.MachineID, MachineID) Then
                            item = cachedItem
                            Exit For
                        End If
                    Else
                        ' An untruncated item loaded without a ClientID is reused for any
                        ' requested ClientID, ApplyLinq narrowing it later; one loaded for a
                        ' client is reused only when ExactMatch accepts the request's ClientID.
                        If cachedItem.ClientID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then
                            Continue For
                        End If

                        ' An item loaded open-only cannot answer a request that includes closed
                        ' jobs; one loaded with False serves either request.
                        If cachedItem.IsNotClosed AndAlso cachedItem.IsNotClosed <> IsNotClosed Then
                            Continue For
                        End If

                        If cachedItem.MachineID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.MachineID, MachineID) Then
                            Continue For
                        End If

                        item = cachedItem
                        Exit For
                    End If
                Next

                ' Cached items always have MasterData set before being added, so Nothing here
                ' means no cached item was chosen.
                If item.MasterData Is Nothing Then
                    'Cache not found, call it live, and then cache the results

                    item.CacheItemID = Date.Now.Ticks
                    item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15118)
                    item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15118)
                    item.MaxRows = APSV.DataLayer.GetMaxRows(15118)

                    Dim conn As New Connection
                    Dim adapter As New SqlClient.SqlDataAdapter
                    Dim dataTable As New DataTable
                    Dim processStartTicks As Long = Date.Now.Ticks

                    ' Keeping the parameters on the item lets ParameterText show them when
                    ' Finalise logs the call.
                    item.Parameters = item.SQLParameters

                    Try
                        APSV.ShowDALHourGlass?.Invoke()

                        Dim openConn As Boolean
                        openConn = conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)
                        If Not openConn Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        Dim sqlCMD As New SqlClient.SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = item.QueryTimeout,
                            .CommandText = item.ProcName
                        }

                        sqlCMD.Parameters.AddRange(item.SQLParameters.ToArray)

                        adapter.SelectCommand = sqlCMD

                        ' BeginLoadData turns off notifications, index upkeep and constraints
                        ' while Fill adds rows.
                        dataTable.BeginLoadData()
                        adapter.Fill(dataTable)
                        dataTable.EndLoadData()

                        ' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept
                        ' and IsMaxRows is set, so later lookups with other filters reload rather
                        ' than reuse this item. A MaxRows of 0 keeps an empty table with the same columns.
                        If item.MaxRows.HasValue AndAlso dataTable.Rows.Count > item.MaxRows Then
                            item.IsMaxRows = True
                            ' The Clone branch is needed because CopyToDataTable throws on an
                            ' empty sequence, which Take(0) would give.
                            dataTable = If(item.MaxRows.Value <= 0, dataTable.Clone(), dataTable.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable)
                        End If

                        item.MasterData = dataTable

                        ' Only a load that got this far is cached; a failed load is never added.
                        CacheItemList.Add(item)

                        item.Finalise(webUserName, processStartTicks, Nothing, Nothing, Nothing, False)

                    Catch ex1 As SqlClient.SqlException
                        item.Finalise(webUserName, processStartTicks, Nothing, Nothing, ex1, False)
                    Catch ex2 As Exception
                        item.Finalise(webUserName, processStartTicks, Nothing, ex2, Nothing, False)
                    Finally
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        adapter.Dispose()
                    End Try

                    ' A failed load is returned as is, without filtering or the max-rows callback.
                    If Not item.Success Then Return item
                End If

                ' Runs for fresh and reused truncated items alike, before ApplyLinq filters the
                ' rows.
                If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)

                'Lookup requested data from the Cache results
                Return item.ApplyLinq(ClientID, IsNotClosed, MachineID)

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region

    End Class

    Public Class CacheExpiry

    End Class

End Namespace
