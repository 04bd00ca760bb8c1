Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.IssueAction_List

	''' <summary>
	''' Loads the issue action list through usp_GetIssueAction_List, caches each result together
	''' with the filters it was fetched with, and hands callers a filtered copy.
	''' </summary>
	Public Class API


		Private ReadOnly _appDbCredentials As AppDBCredentials

		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "IssueAction_List"

		''' <summary>
		''' True only when exactly one cached item has this ID; two items sharing an ID also give
		''' False.
		''' </summary>
		Public ReadOnly Property CacheExists(ByVal id As Int64) As Boolean
			Get
				Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
			End Get
		End Property


		'///CacheItem and Manager

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub


		''' <summary>
		''' IsNotRelatedToIssue = Nothing is simply False, so calling with no arguments asks for the
		''' unfiltered list.
		''' </summary>
		Public Function [Get](Optional ByVal IsNotRelatedToIssue As Boolean = Nothing,
				Optional ByVal IssueID As Int32? = Nothing,
				Optional ByVal JobID As Int32? = Nothing) _
					As CacheItem
			Dim ReturnItem As CacheItem
			Dim MasterItem As New CacheItem(IsNotRelatedToIssue, IssueID, JobID)

			'Inherited Data Elements
			MasterItem.ProcName = "usp_GetIssueAction_List"
			MasterItem.RootName = "IssueAction_List"
			MasterItem.RootDisplayName = "IssueAction_List"

			'ItemSpecific Variables
			Dim webUserName As String = Nothing

			'Setup Error Context
			APSV.LastActivityDateTime = DateTime.Now

			Try

				'Remove Expired
				For i As Integer = 1 To CacheItemList.Count
					Dim item As CacheItem = Nothing
					If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
				Next

				'Get Match
				Dim linq1 = From item As CacheItem In CacheItemList
										Order By item.ExpiryDateTime Descending
				For Each item As CacheItem In linq1
					' A truncated set is missing rows past MaxRows, so it can only be reused for
					' exactly the same filters.
					If item.IsMaxRows = True Then
						If GeneralHelpers.ExactMatch(item.IsNotRelatedToIssue, CType(IsNotRelatedToIssue, Boolean?)) _
											AndAlso GeneralHelpers.ExactMatch(item.IssueID, IssueID) _
										AndAlso GeneralHelpers.ExactMatch(item.JobID, JobID) _
									Then
							'this is what we want i.e. maxrows exactly matches
							MasterItem = item
							Exit For
						Else
							Continue For
						End If
					Else

						' A complete set can serve any narrower request: each of its filters must
						' be unset or equal to the requested one, and ApplyLinq trims the rest. A
						' set cached with no IssueID serves a request for IssueID 7.
						If (item.IsNotRelatedToIssue) AndAlso (Not (item.IsNotRelatedToIssue = IsNotRelatedToIssue)) _
						Then
							Continue For
						ElseIf item.IssueID.HasValue AndAlso (Not GeneralHelpers.ExactMatch(item.IssueID, IssueID)) _
						Then
							Continue For
						ElseIf item.JobID.HasValue AndAlso (Not GeneralHelpers.ExactMatch(item.JobID, JobID)) _
						Then
							Continue For
						Else

							'this is what we want i.e. relevant rows available
							MasterItem = item
							Exit For
						End If
					End If
				Next

				'ReQuery Records if not exact match, max rows, does not exist
				If MasterItem.MasterData Is Nothing Then



					'Setup While Debugging
					MasterItem.CacheItemID = DateTime.Now.Ticks
					MasterItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15142)
					MasterItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15142)
					MasterItem.MaxRows = APSV.DataLayer.GetMaxRows(15142)

					'Standard ReQuery
					Dim cn As New DAL.Framework.Connection
					Dim cmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable
					Dim t As Long = DateTime.Now.Ticks
					MasterItem.Parameters = MasterItem.SQLParameters '////the reason for this code is that usp returns maxrows, if in excesss of a given number thus the UI puts a limit on records being
					'displayed (i.e. MaxRows) and the user can, if desired, can then use the search criteria to search for more....in which we MUST REQUERY...


					Try

                        APSV.ShowDALHourGlass?.Invoke()

                        If Not cn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
							Throw New Exception(cn.ConnectionError)
						End If

						cmd = New SqlCommand() With {
							 .Connection = cn.Conn,
							 .CommandType = CommandType.StoredProcedure,
							 .CommandTimeout = MasterItem.QueryTimeout,
							 .CommandText = MasterItem.ProcName
						}
						' Fresh parameters are built here because a SqlParameter can belong to
						' only one command's collection.
						cmd.Parameters.AddRange(MasterItem.SQLParameters.ToArray)
						da.SelectCommand = cmd
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()
						Dim RetRows As Integer = dt.Rows.Count
						' With MaxRows 500 and 620 rows returned, 500 are kept and IsMaxRows is
						' set. If MaxRows has no value the comparison is Nothing and nothing is
						' cut.
						If RetRows > MasterItem.MaxRows Then
							MasterItem.IsMaxRows = True
							dt = If(MasterItem.MaxRows.Value <= 0, dt.Clone(), dt.AsEnumerable.Take(MasterItem.MaxRows.Value).CopyToDataTable)
						End If
						MasterItem.MasterData = dt

						'Add Item to Collection
						CacheItemList.Add(MasterItem)

						MasterItem.Finalise(webUserName, t)

					Catch ex1 As SqlException
						MasterItem.Finalise(webUserName, t, , , ex1)
					Catch ex2 As Exception
						MasterItem.Finalise(webUserName, t, , ex2)
					Finally
						If Not cn Is Nothing Then cn.CloseConn()
						cn.Dispose()
						da.Dispose()

					End Try

					' On failure the unfiltered item is returned and ApplyLinq is skipped.
					If MasterItem.Success = False Then
						Return MasterItem
					End If

				End If

				If MasterItem.IsMaxRows Then
					APSV.HandleDALIsMaxRows?.Invoke(MasterItem)
				End If

				' Callers get a copy, so the cached table stays whole for later requests.
				ReturnItem = MasterItem.ApplyLinq(IsNotRelatedToIssue, IssueID, JobID)

			Finally
                ' Runs on every exit path, including the early return and exceptions.
                APSV.HideDALHourGlass?.Invoke()
            End Try

			Return ReturnItem

		End Function


	End Class

End Namespace
