' Fetches job-engineer list rows for an optional JobID from a stored procedure and keeps each
' result in an in-memory cache held by each API instance. Get first drops expired items, then
' looks for a stored item whose JobID matches. Only on a miss does it open a connection, fill a
' DataTable, cap it at the configured row count and add it to the list. CacheItem turns the JobID
' into the procedure's input parameter, and Fields names the returned columns.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.JobEngineer_List

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

        'Returns whether exactly one item in the cache matches the cache id
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' Zero matches and duplicate IDs both give False. IDs come from DateTime ticks
                ' when an item is created, so two items made in the same tick would share one.
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)

            End Get

        End Property

        Friend Property CacheName As String = "JobEngineer_List"


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](Optional ByVal JobID As Integer? = Nothing) As CacheItem

            Dim cache As New CacheItem(JobID)
            cache.ProcName = "usp_GetJobEngineer_List"
            cache.RootName = "JobEngineer_List"
            cache.RootDisplayName = "JobEngineer_List"
            Dim webUserName As String = Nothing

            'record activity datetime
            APSV.LastActivityDateTime = DateTime.Now

            Try

                'check expired cache and remove any found
                For i As Integer = 1 To CacheItemList.Count
                    ' Count is read once when the loop starts. Each pass takes one item and puts
                    ' it back only if its expiry is still in the future. With the collection's
                    ' default first-in-first-out order, every item present at the start is checked
                    ' once and expired ones are left out.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                'determine cache availability - if DataTable is not nothing
                '                               then it is cached and available,
                '               otherwise it is not cached
                For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                    ' Capped and uncapped items are matched the same way, on JobID alone. Ordering
                    ' by ExpiryDateTime descending means the match that expires last is taken.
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

                ' Items enter the list only after MasterData is set, so a matched item skips this
                ' block and no query runs.
                If cache.MasterData Is Nothing Then

                    'cache is not stored, assign new ID and get timeout
                    cache.CacheItemID = Date.Now.Ticks
                    ' The same numeric key selects the timeout, the expiry minutes and the row cap
                    ' from the data layer settings.
                    cache.QueryTimeout = APSV.DataLayer.GetQueryTimeout(18978)
                    cache.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(18978)
                    cache.MaxRows = APSV.DataLayer.GetMaxRows(18978)

                    Dim conn As New Connection
                    Dim cmd As SqlCommand
                    Dim dAdap As New SqlDataAdapter
                    Dim dTable As New DataTable
                    Dim start As Long = DateTime.Now.Ticks

                    ' Parameters keeps its own set built from the current JobID. The command below
                    ' gets another fresh set because a SqlParameter cannot belong to two
                    ' collections.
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

                            dTable.BeginLoadData()
                            'fill the DataTable
                            dAdap.Fill(dTable)
                            dTable.EndLoadData()

                            'determine if MaxRows reached
                            Dim fullCount = dTable.Rows.Count

                            ' Example: MaxRows 500 with 620 rows returned marks the item IsMaxRows
                            ' and keeps the first 500. With MaxRows 0 or less, any row at all
                            ' triggers this, and Clone gives an empty table with the same columns
                            ' because CopyToDataTable throws when Take yields nothing.
                            If fullCount > cache.MaxRows Then

                                cache.IsMaxRows = True
                                dTable = If(cache.MaxRows <= 0, dTable.Clone(), dTable.AsEnumerable.Take(cache.MaxRows).CopyToDataTable)

                            End If

                            'load into cache
                            cache.MasterData = dTable
                            CacheItemList.Add(cache)

                            cache.Finalise(webUserName, start, Nothing, Nothing, Nothing, False)

                        Else
                            ' The general Catch below catches this, so a failed connection is
                            ' recorded through Finalise and not thrown to the caller.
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

                    ' A failed load returns straight away and skips the max-rows handler, while
                    ' the outer Finally still hides the hourglass.
                    If cache.Success = False Then
                        Return cache
                    End If
                End If

                If cache.IsMaxRows Then
                    APSV.HandleDALIsMaxRows?.Invoke(cache)
                End If

                Return cache

            Finally
                ' Runs on every exit, including cache hits where ShowDALHourGlass was never
                ' invoked.
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

End Namespace

Namespace Silos.JobEngineer_List

    Public Class CacheExpiry
        'PLACEHOLDER. Only required when first creating component
    End Class


End Namespace

Namespace Silos.JobEngineer_List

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

Namespace Silos.JobEngineer_List

    Public Module Fields
        Public ENGINEERUID As String = "ENGINEERUID"
        Public ENGINEERUSERDISPLAYNAME As String = "ENGINEERUSERDISPLAYNAME"
        Public JOBID As String = "JOBID"
    End Module

End Namespace
