' Caches an IssueAction_List query result and derives filtered views from it. The three filter
' properties feed both the stored procedure parameters and ApplyLinq. ApplyLinq copies this
' entry's metadata into a new item and keeps only the MasterData rows that fit the requested
' filter. In this way one broad cached load can answer narrower requests.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos

	Namespace IssueAction_List
		Public Class CacheItem
			Inherits DAL.Framework.CacheItem


			''' <summary>
			''' False means no filter on this column; it does not mean "only unrelated rows".
			''' </summary>
			Public Property IsNotRelatedToIssue As Boolean

			Public Property IssueID As Int32?

			Public Property JobID As Int32?


			Public ReadOnly Property SQLParameters As List(Of SqlParameter)
				Get
					Dim lst As New List(Of SqlParameter)
					lst.Add(ParameterHelper.CreateParameter("IsNotRelatedToIssue", SqlDbType.Bit, ParameterDirection.Input, Me.IsNotRelatedToIssue))
					lst.Add(ParameterHelper.CreateParameter("IssueID", SqlDbType.Int, ParameterDirection.Input, Me.IssueID))
					lst.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, Me.JobID))
					Return lst
				End Get
			End Property

			Public ReadOnly Property LinqParameters As List(Of SqlParameter)
				Get
					Dim lst As New List(Of SqlParameter)
					lst.AddRange(SQLParameters)
					Return lst
				End Get
			End Property

			Public Sub New()
				MyBase.New()
			End Sub

			Public Sub New(ByVal IsNotRelatedToIssue As Boolean, ByVal IssueID As Int32?, ByVal JobID As Int32?)
				Me.IsNotRelatedToIssue = IsNotRelatedToIssue
				Me.IssueID = IssueID
				Me.JobID = JobID
			End Sub

			''' <summary>
			''' MasterData must already be loaded. The result gets its own table, so the cached
			''' entry is left unchanged.
			''' </summary>
			Public Function ApplyLinq(ByVal IsNotRelatedToIssue As Boolean, ByVal IssueID As Int32?, ByVal JobID As Int32?) As CacheItem

				' The constructor values are overwritten below, so the result describes the
				' requested filter rather than the cached one.
				Dim tItem As New CacheItem(Me.IsNotRelatedToIssue, Me.IssueID, Me.JobID)
				tItem.IsNotRelatedToIssue = IsNotRelatedToIssue
				tItem.IssueID = IssueID
				tItem.JobID = JobID
				tItem.CacheItemID = CacheItemID
				tItem.CacheExpiryMins = CacheExpiryMins
				tItem.ExpiryDateTime = ExpiryDateTime
				tItem.ProcName = ProcName
				tItem.RootName = RootName
				tItem.RootDisplayName = RootDisplayName
				tItem.IsMaxRows = IsMaxRows
				If Not (LinqParameters Is Nothing OrElse LinqParameters.Count = 0) Then
					Dim rows As IEnumerable(Of DataRow)
					Try
						' A null IssueID or JobID skips that test. For example, an entry loaded
						' with IssueID Nothing and asked for IssueID 7 keeps only the rows whose
						' ISSUEID is 7.
						Dim linq1 = From row As DataRow In MasterData
													Where
													 ((
																(Not tItem.IsNotRelatedToIssue) _
															OrElse
															 (tItem.IsNotRelatedToIssue AndAlso row.Field(Of Boolean)(Fields.ISNOTRELATEDTOISSUE))
													) _
											AndAlso
														 (
															(tItem.IssueID Is Nothing) OrElse (Not tItem.IssueID Is Nothing AndAlso row.Field(Of Int32?)(Fields.ISSUEID) = tItem.IssueID)
													) _
											AndAlso
														 (
															(tItem.JobID Is Nothing) OrElse (Not tItem.JobID Is Nothing AndAlso row.Field(Of Int32?)(Fields.JOBID) = tItem.JobID)
													)
													 )
													Select row
						rows = linq1
					Catch ex As Exception
						Throw New Exception("Linq filtering exception for IssueAction_List", ex)
					End Try
					If Not (rows Is Nothing OrElse rows.Count = 0) Then
						tItem.MasterData = rows.CopyToDataTable
					Else
						' CopyToDataTable throws on an empty sequence, so when no row matches, the
						' result is an empty table with the same columns instead.
						tItem.MasterData = Me.MasterData.Clone
					End If
				Else
					tItem.MasterData = Me.MasterData.Copy
				End If

				Return tItem
			End Function

		End Class
	End Namespace

End Namespace
