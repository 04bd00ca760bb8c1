' Holds the filter values for an issue-list query and turns them into stored-procedure input
' parameters. It can also derive a narrower result from an already loaded result set without
' another database call. ApplyLinq builds a new item that carries the requested filters and the
' source item's cache metadata. It then keeps only those rows of MasterData whose columns match
' every filter that has a value. Column names come from the Fields module, so a filter and its
' column must be renamed together.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.Issue_List
Public Class CacheItem : Inherits Framework.CacheItem

    Public Property ActionPriorityID As Integer?
    Public Property ClientID As Integer?
    Public Property IssueNumber As Integer?
    Public Property JobID As Integer?
    Public Property MachineID As Integer?
    Public Property RegionID As Integer?
    Public Property FilterIssueStatusID As Integer?

    ''' <summary>
    ''' Builds a new list on every read, with one Int input per filter in a fixed order; a filter
    ''' left as Nothing is still added, and its value is handed to ParameterHelper as is.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)

            params.Add(ParameterHelper.CreateParameter("ActionPriorityID", SqlDbType.Int, ParameterDirection.Input, ActionPriorityID))
            params.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            params.Add(ParameterHelper.CreateParameter("IssueNumber", SqlDbType.Int, ParameterDirection.Input, IssueNumber))
            params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
            params.Add(ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
            params.Add(ParameterHelper.CreateParameter("RegionID", SqlDbType.Int, ParameterDirection.Input, RegionID))
            params.Add(ParameterHelper.CreateParameter("FilterIssueStatusID", SqlDbType.Int, ParameterDirection.Input, FilterIssueStatusID))

            Return params
        End Get
    End Property

    ''' <summary>
    ''' Returns a fresh copy of SQLParameters, so it holds the same seven entries and a caller can
    ''' change one list without touching the other.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ActionPriorityID As Integer?, ClientID As Integer?, IssueNumber As Integer?, JobID As Integer?, MachineID As Integer?, RegionID As Integer?, FilterIssueStatusID As Integer?)
        Me.ActionPriorityID = ActionPriorityID
        Me.ClientID = ClientID
        Me.IssueNumber = IssueNumber
        Me.JobID = JobID
        Me.MachineID = MachineID
        Me.RegionID = RegionID
        Me.FilterIssueStatusID = FilterIssueStatusID
    End Sub

    ''' <summary>
    ''' FilterIssueStatusID is not an argument: the new item keeps this item's value, and the rows
    ''' are not filtered on it.
    ''' </summary>
    Public Function ApplyLinq(ByVal ActionPriorityID As Integer?, ByVal ClientID As Integer?, ByVal IssueNumber As Integer?, ByVal JobID As Integer?, ByVal MachineID As Integer?, ByVal RegionID As Integer?) As Silos.Issue_List.CacheItem

        Dim filtered As Silos.Issue_List.CacheItem = New Silos.Issue_List.CacheItem(Me.ActionPriorityID, Me.ClientID, Me.IssueNumber, Me.JobID, Me.MachineID, Me.RegionID, Me.FilterIssueStatusID)

        filtered.ActionPriorityID = ActionPriorityID
        filtered.ClientID = ClientID
        filtered.IssueNumber = IssueNumber
        filtered.JobID = JobID
        filtered.MachineID = MachineID
        filtered.RegionID = RegionID

        ' Cache metadata is copied from this item so the filtered result expires and reports like
        ' its source.
        filtered.CacheItemID = CacheItemID
        filtered.CacheExpiryMins = CacheExpiryMins
        filtered.ExpiryDateTime = ExpiryDateTime
        filtered.ProcName = ProcName
        filtered.RootName = RootName
        filtered.RootDisplayName = RootDisplayName
        filtered.IsMaxRows = IsMaxRows

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim rows As IEnumerable(Of DataRow)

            Try
                ' A filter with no value lets every row through. A set filter keeps only rows
                ' whose column equals it, and a null column never matches because the nullable
                ' comparison yields Nothing, which Where treats as false. Example: ClientID 5 with
                ' every other filter Nothing keeps just the rows whose CLIENTID is 5.
                rows = From row In MasterData
                       Where (Not filtered.ActionPriorityID.HasValue OrElse (filtered.ActionPriorityID.HasValue AndAlso row.Field(Of Integer?)(Fields.ACTIONPRIORITYID) = filtered.ActionPriorityID)) _
                       AndAlso (Not filtered.ClientID.HasValue OrElse (filtered.ClientID.HasValue AndAlso row.Field(Of Integer?)(Fields.CLIENTID) = filtered.ClientID)) _
                       AndAlso (Not filtered.IssueNumber.HasValue OrElse (filtered.IssueNumber.HasValue AndAlso row.Field(Of Integer?)(Fields.ISSUENUMBER) = filtered.IssueNumber)) _
                       AndAlso (Not filtered.JobID.HasValue OrElse (filtered.JobID.HasValue AndAlso row.Field(Of Integer?)(Fields.JOBID) = filtered.JobID)) _
                       AndAlso (Not filtered.MachineID.HasValue OrElse (filtered.MachineID.HasValue AndAlso row.Field(Of Integer?)(Fields.MACHINEID) = filtered.MachineID)) _
                       AndAlso (Not filtered.RegionID.HasValue OrElse (filtered.RegionID.HasValue AndAlso row.Field(Of Integer?)(Fields.REGIONID) = filtered.RegionID))
                       Select row

            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Issue_List", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so when nothing matches, the result is
            ' an empty clone that keeps MasterData's columns.
            If rows IsNot Nothing AndAlso rows.Count > 0 Then
                filtered.MasterData = rows.CopyToDataTable
            Else
                filtered.MasterData = MasterData.Clone
            End If

        Else
            ' Copy duplicates both schema and rows, so the filtered item never shares a table with
            ' its source.
            filtered.MasterData = MasterData.Copy
        End If

        Return filtered

    End Function

End Class
End Namespace
