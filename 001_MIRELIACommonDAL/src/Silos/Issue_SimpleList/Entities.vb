' Carries one Issue_SimpleList request and its result: the three filter values, the
' stored-procedure parameters built from them, and the cached DataTable. ApplyLinq derives what
' Get returns by copying the entry's metadata and narrowing the table to the requested IssueID and
' MachineID. FilterIssueStatusID is applied only by the procedure, so a cached entry must already
' match it.
Imports System.Data.SqlClient
Imports MIRELIA.Common.Helpers

Namespace Silos.Issue_SimpleList

Public Class CacheExpiry
End Class

Public Class CacheItem
	Inherits Framework.CacheItem

	Public Property IssueID As Integer?
	Public Property MachineID As Integer?
	Public Property FilterIssueStatusID As Integer?

	''' <summary>
	''' Builds a new list and new parameters on each read, so every command gets its own objects; a
	''' Nothing filter is passed to CreateParameter as is.
	''' </summary>
	Public ReadOnly Property SQLParameters As List(Of SqlParameter)
		Get
			Dim params As New List(Of SqlParameter)
			params.Add(Helpers.ParameterHelper.CreateParameter("IssueID", SqlDbType.Int, ParameterDirection.Input, IssueID))
			params.Add(Helpers.ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
			params.Add(Helpers.ParameterHelper.CreateParameter("FilterIssueStatusID", SqlDbType.Int, ParameterDirection.Input, FilterIssueStatusID))
			Return params
		End Get
	End Property
	''' <summary>
	''' Holds the same three parameters as SQLParameters, so ApplyLinq takes its filtering branch.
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
	Public Sub New(
		issueID As Integer?,
		machineID As Integer?,
		filterIssueStatusID As Integer?
	)
		Me.IssueID = issueID
		Me.MachineID = machineID
		Me.FilterIssueStatusID = filterIssueStatusID
	End Sub

	Public Function ApplyLinq(
		ByVal issueID As Integer?,
		ByVal machineID As Integer?
	) As CacheItem
		' Starts from this entry's filters, then overwrites IssueID and MachineID with the
		' requested values so the result describes the request.
		Dim returnCacheItem As New CacheItem(Me.IssueID, Me.MachineID, Me.FilterIssueStatusID)

		returnCacheItem.IssueID = issueID
		returnCacheItem.MachineID = machineID
		returnCacheItem.CacheItemID = Me.CacheItemID
		returnCacheItem.CacheExpiryMins = Me.CacheExpiryMins
		returnCacheItem.ExpiryDateTime = Me.ExpiryDateTime
		returnCacheItem.ProcName = Me.ProcName
		returnCacheItem.RootName = Me.RootName
		returnCacheItem.RootDisplayName = Me.RootDisplayName
		returnCacheItem.IsMaxRows = Me.IsMaxRows

		If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
			Dim filteredMasterData As IEnumerable(Of DataRow)
			Try
				' A row stays when the requested value is Nothing or equals the column; e.g.
				' IssueID 42 with MachineID Nothing keeps every row whose ISSUEID is 42.
				filteredMasterData = Me.MasterData.AsEnumerable() _
				  .Where(Function(row) (returnCacheItem.IssueID Is Nothing OrElse row.Field(Of Integer?)(Fields.ISSUEID) = returnCacheItem.IssueID) _
				                       AndAlso (returnCacheItem.MachineID Is Nothing OrElse row.Field(Of Integer?)(Fields.MACHINEID) = returnCacheItem.MachineID)) _
					.Select(Function(row) row)
			Catch e As Exception
				Throw New Exception("Linq filtering exception for Issue_SimpleList", e)
			End Try
			' CopyToDataTable throws on an empty sequence, so when no row matches the result is an
			' empty clone with the same columns.
			If filteredMasterData IsNot Nothing AndAlso filteredMasterData.Count > 0 Then
				returnCacheItem.MasterData = filteredMasterData.CopyToDataTable()
			Else
				returnCacheItem.MasterData = Me.MasterData.Clone()
			End If
		Else
			' Copy duplicates the rows as well as the schema, so the cached table itself is never
			' handed out.
			returnCacheItem.MasterData = Me.MasterData.Copy()
		End If

		Return returnCacheItem
	End Function

End Class
End Namespace
