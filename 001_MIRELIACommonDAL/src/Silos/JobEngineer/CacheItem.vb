' Holds a job-engineer cache entry's two filter values, turns them into stored-procedure
' parameters, and derives filtered copies of its cached rows. SQLParameters builds the inputs from
' JobEngineerID and JobID. ApplyLinq copies this entry's settings into a new item and narrows its
' MasterData by the IDs passed in, leaving this entry's own table untouched.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.JobEngineer

    Public Class CacheItem
        Inherits MIRELIA.Common.DAL.Framework.CacheItem

        Public Property JobEngineerID As Integer?
        Public Property JobID As Integer?

        ''' <summary>
        ''' Built anew on every read, so each caller gets its own SqlParameter objects, since one
        ''' parameter cannot sit in two commands' collections at once.
        ''' </summary>
        Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
            Get
                Dim parameters As New List(Of SqlClient.SqlParameter)

                parameters.Add(Helpers.ParameterHelper.CreateParameter("JobEngineerID", SqlDbType.Int, ParameterDirection.Input, JobEngineerID))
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

        Public Sub New(JobEngineerID As Integer?, JobID As Integer?)

            Me.JobEngineerID = JobEngineerID
            Me.JobID = JobID

        End Sub


        ''' <summary>
        ''' Returns a new item whose rows are this entry's MasterData filtered by the given IDs, and
        ''' a Nothing argument drops that column's test. Example: JobEngineerID Nothing and JobID 7
        ''' keeps every row whose JOBID is 7, whatever its JOBENGINEERID. The ID, expiry and
        ''' procedure details are copied across one by one.
        ''' </summary>
        Public Function ApplyLinq(JobEngineerID As Integer?, JobID As Integer?) As CacheItem

            Dim item As New CacheItem(Me.JobEngineerID, Me.JobID)

            item.JobEngineerID = JobEngineerID
            item.JobID = JobID

            item.CacheItemID = CacheItemID
            item.CacheExpiryMins = CacheExpiryMins
            item.ExpiryDateTime = ExpiryDateTime
            item.ProcName = ProcName
            item.RootName = RootName
            item.RootDisplayName = RootDisplayName
            item.IsMaxRows = IsMaxRows

            If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then

                'specify linq statement here
                Dim rows As IEnumerable(Of DataRow)

                Try

                    rows = From row In MasterData
                           Where (If(item.JobEngineerID Is Nothing, True, item.JobEngineerID.HasValue AndAlso row.Field(Of Integer?)(Fields.JOBENGINEERID) = item.JobEngineerID)) _
                           AndAlso (If(item.JobID Is Nothing, True, item.JobID.HasValue AndAlso row.Field(Of Integer?)(Fields.JOBID) = item.JobID))
                           Select row

                Catch ex As Exception
                    Throw New Exception("Linq filtering exception for JobEngineer", ex)
                End Try

                ' CopyToDataTable throws on an empty sequence, so when nothing matches the item
                ' gets a Clone instead, with the same columns and no rows.
                If rows IsNot Nothing AndAlso rows.Count > 0 Then
                    item.MasterData = rows.CopyToDataTable
                Else
                    'create empty datatable
                    item.MasterData = MasterData.Clone
                End If

            Else

                item.MasterData = MasterData.Copy


            End If

            Return item

        End Function

    End Class

End Namespace
