' Serves timesheet summary data for an optional job ID, keeping results in an in-memory cache
' shared by all calls on the instance. Each Get first drops expired items, then reuses the cached
' item with the latest expiry whose JobID GeneralHelpers.ExactMatch accepts. Only on a miss does
' it run the stored procedure, cap the rows at MaxRows and add the new item to the cache. Results
' and errors both pass through the item's Finalise, and APSV callbacks show and hide a wait
' indicator and report truncated results.
Imports MIRELIA.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports MIRELIA.Common.Helpers

Namespace Silos.TimesheetSummary

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' BlockingCollection lets concurrent Get calls take and add items without extra locking.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)

    Friend Property CacheName As String

    ''' <summary>
    ''' Default indexer, so api(id) works; True only when exactly one cached item has that id, so a
    ''' missing id and a duplicated id both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item In Me.CacheItemList
                    Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)

        Me.CacheItemList = New BlockingCollection(Of CacheItem)
        Me.CacheName = "TimesheetSummary"

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Retrieves TimesheetSummary into CachItem OBJECT. Data located either in cache
    ''' or via database. 
    ''' </summary>
    ''' <param name="jobID">
    ''' Restrict result to the relevant JobID.
    ''' </param>
    ''' <returns>
    ''' Cacheitem OBJECT
    ''' </returns>
    Public Function [Get](
        Optional ByVal JobID As Integer? = Nothing
        ) As CacheItem

        ' Starts as the request item; it is replaced below by a cached item on a hit, otherwise
        ' filled from the database.
        Dim myCacheItem As New CacheItem(JobID)

        'initialise core cache-item settings
        myCacheItem.ProcName = "usp_GetTimesheetSummary"
        myCacheItem.RootName = "TimesheetSummary"
        myCacheItem.RootDisplayName = "TimesheetSummary"

        ' Stays Nothing here and is passed to every Finalise call.
        Dim webUserName As String = Nothing

        'set last activity date time
        APSV.LastActivityDateTime = DateTime.Now

        Try

            'cache expire: Remove cache items that have expired
            For takeIndex As Integer = 1 To CacheItemList.Count
                Dim takenItem As CacheItem = Nothing
                If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
            Next

            'cache expire: Get newest cache item first before attempting to locate cache

            For Each item In (From cachedItem In CacheItemList
                              Order By cachedItem.ExpiryDateTime Descending)

                ' Both branches accept only an ExactMatch on JobID, so a truncated item is reused
                ' just like a complete one; the descending order makes the match with the latest
                ' expiry win.
                If item.IsMaxRows Then

                    'optimization get max row cache item, stipulate 'Exact' match only

                    If GeneralHelpers.ExactMatch(item.JobID, JobID) Then
                        myCacheItem = item
                        Exit For
                    End If

                Else

                    'Filter

                    If GeneralHelpers.ExactMatch(item.JobID, JobID) Then
                        myCacheItem = item
                        Exit For
                    End If

                End If

            Next item

            ' No MasterData means the search found no usable item, so the data is loaded from the
            ' database.
            If myCacheItem.MasterData Is Nothing Then

                ' The current tick count becomes the id that CacheExists looks up.
                myCacheItem.CacheItemID = DateTime.Now.Ticks
                myCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2265)
                myCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2265)
                myCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(2265)

                Dim myConn As New Connection
                Dim mySqlCommand As SqlClient.SqlCommand
                Dim mySqlDataAdapter As New SqlClient.SqlDataAdapter
                Dim myDataTable As New DataTable

                Dim startDate = DateTime.Now.Ticks

                myCacheItem.Parameters = myCacheItem.SQLParameters

                Try

                    APSV.ShowDALHourGlass?.Invoke()

                    If myConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then

                        Throw New Exception(myConn.ConnectionError)

                    End If

                    mySqlCommand = New SqlClient.SqlCommand With {
                        .Connection = myConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = myCacheItem.QueryTimeout,
                        .CommandText = myCacheItem.ProcName
                    }

                    ' SQLParameters builds new SqlParameter objects on each read, so the command
                    ' gets its own set rather than the list stored in Parameters; an SqlParameter
                    ' can belong to only one parameter collection.
                    mySqlCommand.Parameters.AddRange(myCacheItem.SQLParameters.ToArray)

                    mySqlDataAdapter.SelectCommand = mySqlCommand

                    ' BeginLoadData suspends notifications, index upkeep and constraints during
                    ' Fill; EndLoadData restores them.
                    myDataTable.BeginLoadData()
                    mySqlDataAdapter.Fill(myDataTable)
                    myDataTable.EndLoadData()

                    ' For example, with MaxRows 500 and 750 rows returned, the first 500 rows are
                    ' kept and IsMaxRows is set. With MaxRows 0, an empty table with the same columns
                    ' is kept.
                    If (myDataTable.Rows.Count > myCacheItem.MaxRows) Then

                        myCacheItem.IsMaxRows = True
                        myDataTable = If(myCacheItem.MaxRows <= 0, myDataTable.Clone(), (From row In myDataTable Take myCacheItem.MaxRows).CopyToDataTable)

                    End If

                    myCacheItem.MasterData = myDataTable

                    ' Only a fully loaded table is cached; a failed query never reaches this line,
                    ' so the next call for that job queries the database again.
                    CacheItemList.Add(myCacheItem)

                    myCacheItem.Finalise(webUserName, startDate)

                Catch sqlEx As SqlClient.SqlException

                    ' SQL errors and other errors go to different Finalise arguments, and in both
                    ' cases the item is not cached.
                    myCacheItem.Finalise(webUserName, startDate, Nothing, Nothing, sqlEx)

                Catch generalEx As Exception

                    myCacheItem.Finalise(webUserName, startDate, Nothing, generalEx)

                Finally

                    If myConn IsNot Nothing Then

                        myConn.CloseConn()

                    End If

                    myConn.Dispose()
                    mySqlDataAdapter.Dispose()

                End Try

                ' An unsuccessful item is returned straight away, skipping the max-rows callback;
                ' the outer Finally still hides the wait indicator.
                If myCacheItem.Success = False Then

                    Return myCacheItem

                End If

            End If

            ' Runs for cache hits too, so every Get that yields a truncated item notifies the
            ' handler.
            If myCacheItem.IsMaxRows Then

                APSV.HandleDALIsMaxRows?.Invoke(myCacheItem)

            End If

            Return myCacheItem

        Finally

            ' Runs on every exit from the method, including cache hits where the indicator was
            ' never shown.
            APSV.HideDALHourGlass?.Invoke()

        End Try

    End Function

End Class

Public Class CacheExpiry

End Class

End Namespace
