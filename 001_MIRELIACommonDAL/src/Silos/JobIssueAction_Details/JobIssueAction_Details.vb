' Loads job issue and action detail rows for an optional JobID through a stored procedure, caching
' each loaded table in a list owned by the API instance. Get prunes expired entries and reuses the
' latest-expiring entry whose JobID matches. Otherwise it queries the database, truncates the rows
' to the configured maximum and stores the new entry. Load errors are caught and recorded on the
' returned item through Finalise instead of propagating. CacheItem supplies the JobID parameter.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.JobIssueAction_Details

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        'Returns whether exactly one item in the cache matches the cache id
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry has this ID, so an absent ID and a duplicated
                ' one both return False.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)

            End Get

        End Property

        Friend Property CacheName As String = "JobIssueAction_Details"


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal JobID As Integer? = Nothing) As CacheItem

            Dim cache As New CacheItem(JobID)
            cache.ProcName = "usp_GetJobIssueAction_Details"
            cache.RootName = "JobIssueAction_Details"
            cache.RootDisplayName = "JobIssueAction_Details"
            Dim webUserName As String = Nothing

            'record activity datetime
            APSV.LastActivityDateTime = DateTime.Now

            Try

                'check expired cache and remove any found
                For i As Integer = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Rotates through the items once. TryTake removes one, and Add puts it back
                    ' only while its ExpiryDateTime is later than now, so expired entries leave
                    ' the cache by not being returned.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'determine cache availability - if DataTable is not nothing
                '                               then it is cached and available,
                '               otherwise it is not cached
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    If item.IsMaxRows Then
                        If GeneralHelpers.ExactMatch(item.JobID, JobID) Then

                            cache = item
                            Exit For

                        End If
                    Else

                        If GeneralHelpers.ExactMatch(item.JobID, JobID) Then

                            cache = item
                            Exit For

                        End If
                    End If
                Next

                ' A matched entry carries the MasterData assigned before it was stored, so only a
                ' miss reaches the database.
                If cache.MasterData Is Nothing Then

                    'cache is not stored, assign new ID and get timeout
                    cache.CacheItemID = Date.Now.Ticks
                    ' Key 13310 is passed unchanged to all three data-layer settings lookups.
                    cache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(13310)
                    cache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(13310)
                    cache.MaxRows = APSV.DataLayer.GetMaxRows(13310)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim dAdap As New SqlDataAdapter
                    Dim dTable As New DataTable
                    Dim start As Long = DateTime.Now.Ticks

                    ' Stores one parameter set on the item. The command gets a separately built
                    ' set, since SqlParameter objects attached to one collection cannot be added
                    ' to another.
                    cache.Parameters = cache.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()

                        'open connection and read data
                        If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = True Then
                            cmd = New SqlCommand() With {.Connection = conn.Conn,
                                                   .CommandType = CommandType.StoredProcedure,
                                                   .CommandTimeout = cache.QueryTimeout,
                                                   .CommandText = cache.ProcName}

                            'add parameters to the command
                            cmd.Parameters.AddRange(cache.SQLParameters.ToArray)

                            'pass the command to the data adapter
                            dAdap.SelectCommand = cmd

                            ' Turns off notifications, index upkeep and constraint checks during
                            ' Fill. EndLoadData restores them and raises any constraint error
                            ' inside this Try.
                            dTable.BeginLoadData()
                            'fill the DataTable
                            dAdap.Fill(dTable)
                            dTable.EndLoadData()

                            'determine if MaxRows reached
                            Dim fullCount = dTable.Rows.Count

                            ' Example: with MaxRows 100 and 100 rows nothing changes, since the
                            ' test is strictly greater. With 101 rows, IsMaxRows is set and rows 1
                            ' to 100 are kept. A MaxRows of 0 or below uses Clone, giving the
                            ' columns with no rows, because CopyToDataTable throws on an empty
                            ' sequence.
                            If fullCount > cache.MaxRows Then

                                cache.IsMaxRows = True
                                dTable = If(cache.MaxRows <= 0, dTable.Clone(), dTable.AsEnumerable.Take(cache.MaxRows).CopyToDataTable)

                            End If

                            'load into cache
                            cache.MasterData = dTable
                            ' Only a completed fill reaches this Add. Every failure path goes to a
                            ' Catch and leaves the list unchanged.
                            CacheItemList.Add(cache)

                            cache.Finalise(webUserName, start, Nothing, Nothing, Nothing, False)

                        Else
                            ' Raised as a plain exception so the general Catch below records the
                            ' connection error on the item.
                            Throw New Exception(conn.ConnectionError)
                        End If

                    Catch ex As SqlClient.SqlException
                        cache.Finalise(webUserName, start, Nothing, Nothing, ex, False)
                    Catch ex As Exception
                        cache.Finalise(webUserName, start, Nothing, ex, Nothing, False)
                    Finally
                        'close connection
                        If conn IsNot Nothing Then conn.CloseConn()
                        conn.Dispose()
                        dAdap.Dispose()

                    End Try

                    ' A failed load is returned at once, without the max-rows handler.
                    If cache.Success = False Then
                        Return cache
                    End If
                End If

                If cache.IsMaxRows Then
                    ' Also raised for cache hits, so a capped stored result notifies the handler
                    ' on every request that reuses it.
                    APSV.HandleDALIsMaxRows?.Invoke(cache)
                End If

                Return cache

            Finally
                ' Runs on every exit, including hits where the hourglass was never shown.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace

Namespace Silos.JobIssueAction_Details

    Public Class CacheExpiry
        'PLACEHOLDER. Only required when first creating component
    End Class


End Namespace

Namespace Silos.JobIssueAction_Details

    ''' <summary>
    ''' A cache entry for this silo that carries only JobID. The parameterless constructor leaves
    ''' JobID as Nothing, which SQLParameters still passes to CreateParameter as the JobID input.
    ''' </summary>
    Public Class CacheItem
        Inherits MIRELIA.Common.DAL.Framework.CacheItem

        Public Property JobID As Integer?

        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)

                parameters.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

                Return parameters
            End Get
        End Property

        Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)

            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)

                parameters.AddRange(SQLParameters)

                Return parameters
            End Get
        End Property

        Public Sub New()

        End Sub

        Public Sub New(JobID As Integer?)

            Me.JobID = JobID

        End Sub


    End Class

End Namespace

Namespace Silos.JobIssueAction_Details

    ''' <summary>
    ''' These are mutable public fields rather than constants, so assigning one changes the name
    ''' that every user of it sees.
    ''' </summary>
    Public Module Fields
        Public ACTIONTEXT As String = "ACTIONTEXT"
        Public COMPLAINTTEXT As String = "COMPLAINTTEXT"
        Public ISSUEID As String = "ISSUEID"
        Public JOBID As String = "JOBID"
        Public TOBECOMPLETEDTEXT As String = "TOBECOMPLETEDTEXT"
    End Module

End Namespace
