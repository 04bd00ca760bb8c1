' Serves issue lists from a stored procedure through an in-memory cache kept per API instance. Get
' turns the optional filters into a CacheItem, drops expired entries, and looks for a live entry
' that can answer the request. Only when no entry fits does it open a connection, run the
' procedure, cap the rows and add the result to CacheItemList. In both cases the caller receives a
' filtered copy from ApplyLinq rather than the cached item, so later calls still see the cached
' data unchanged.
Imports System.Data.SqlClient
Imports MIRELIA.Common.Helpers

Namespace Silos.Issue_SimpleList
Public Class API
	''' <summary>
	''' Shared across Get calls on this instance and pruned by the expiry sweep at the start of each
	''' call.
	''' </summary>
	Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "Issue_SimpleList"
	Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
	Default Public ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			' True only when exactly one cached entry carries this ID; an entry's ID is set from
			' DateTime.Now.Ticks when it is filled.
			Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
		End Get
	End Property
	Public Sub New(appDbCredentials As Framework.AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub
	Public Function [Get](
									Optional ByVal IssueID As Integer? = Nothing,
									Optional ByVal MachineID As Integer? = Nothing,
									Optional ByVal FilterIssueStatusID As Integer? = Nothing
									) As CacheItem
		Dim cachedItem As New CacheItem(IssueID, MachineID, FilterIssueStatusID)
		cachedItem.ProcName = "usp_GetIssue_SimpleList"
		cachedItem.RootName = "Issue_SimpleList"
		cachedItem.RootDisplayName = "Issue_SimpleList"

		'run a DB call if there is not a valid cached Item
		Dim webUserName As String = Nothing

		ApSv.LastActivityDateTime = DateTime.Now
		Try

			'get rid of expired cache items
			For i As Integer = 1 To Me.CacheItemList.Count
				Dim itemOut As CacheItem = Nothing
				If Me.CacheItemList.TryTake(itemOut) AndAlso itemOut.ExpiryDateTime > DateTime.Now Then Me.CacheItemList.Add(itemOut)
			Next

			'look in the cache
			For Each candidate As CacheItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
				' A truncated table may lack rows for other filter values, so it is reused only
				' for an identical request.
				If candidate.IsMaxRows Then
					'if it's Max Rows then an exact match must be found
					If GeneralHelpers.ExactMatch(candidate.IssueID, IssueID) _
					   AndAlso GeneralHelpers.ExactMatch(candidate.MachineID, MachineID) _
					   AndAlso GeneralHelpers.ExactMatch(candidate.FilterIssueStatusID, FilterIssueStatusID) Then
						cachedItem = candidate
						'found one, so quit
						Exit For
					End If
				Else
					' A full table loaded with Nothing for IssueID or MachineID holds rows for
					' every value, and ApplyLinq narrows them later; e.g. an entry loaded with
					' IssueID Nothing and MachineID 7 answers a request for IssueID 42 and
					' MachineID 7.
					If candidate.IssueID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(candidate.IssueID, IssueID) Then
						'required an exact match but no match, so try next item
						Continue For
					End If
					If candidate.MachineID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(candidate.MachineID, MachineID) Then
						'required an exact match but no match, so try next item
						Continue For
					End If
					' FilterIssueStatusID is not filtered in memory, so it must always match the
					' cached value.
					If Not GeneralHelpers.ExactMatch(candidate.FilterIssueStatusID, FilterIssueStatusID) Then
						Continue For
					End If
					cachedItem = candidate
					Exit For
				End If
			Next

			' MasterData is still Nothing only when no cached entry was chosen.
			If cachedItem.MasterData Is Nothing Then
				cachedItem.CacheItemID = DateTime.Now.Ticks
				cachedItem.QueryTimeout = ApSv.DataLayer.GetQueryTimeout(15132)
				cachedItem.CacheExpiryMins = ApSv.DataLayer.GetCacheExpiryMins(15132)
				cachedItem.MaxRows = ApSv.DataLayer.GetMaxRows(15132)

				Dim conn As New Framework.Connection
				Dim sqlAdapter As New SqlDataAdapter
				Dim command As SqlCommand
				Dim returnDataTable As New DataTable
				Dim startTicks As Long = DateTime.Now.Ticks
				cachedItem.Parameters = cachedItem.SQLParameters

				Try
					ApSv.ShowDALHourGlass?.Invoke()
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If
					command = New SqlCommand() With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = cachedItem.QueryTimeout,
						.CommandText = cachedItem.ProcName
					}
					' SQLParameters builds fresh SqlParameter objects on each read, which matters
					' because a parameter already held by one command's collection cannot be added
					' to another.
					command.Parameters.AddRange(cachedItem.SQLParameters.ToArray)
					sqlAdapter.SelectCommand = command
					returnDataTable.BeginLoadData()
					sqlAdapter.Fill(returnDataTable)
					returnDataTable.EndLoadData()
					Dim rowCount As Integer = returnDataTable.Rows.Count
					' E.g. with MaxRows 500 and 620 rows returned, the first 500 rows are kept and
					' IsMaxRows is set; MaxRows 0 yields an empty clone with the same columns,
					' because CopyToDataTable throws on an empty sequence.
					If rowCount > cachedItem.MaxRows Then
						cachedItem.IsMaxRows = True
						Dim rows = returnDataTable.AsEnumerable().Take(cachedItem.MaxRows.Value)
						returnDataTable = If(cachedItem.MaxRows.Value <= 0, returnDataTable.Clone(), rows.CopyToDataTable())
					End If
					cachedItem.MasterData = returnDataTable
					' Queries that throw skip this Add, so failed loads are not cached.
					CacheItemList.Add(cachedItem)

					cachedItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

				Catch sqlEx As SqlException
					cachedItem.Finalise(webUserName, startTicks, Nothing, Nothing, sqlEx, False)
				Catch ex As Exception
					cachedItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
					sqlAdapter.Dispose()
				End Try

				' On failure the unfiltered item carrying the error is returned directly, skipping
				' the max-rows hook and ApplyLinq.
				If Not cachedItem.Success Then Return cachedItem

			End If

			' Runs for cache hits as well as fresh loads whenever the chosen data was truncated.
			If cachedItem.IsMaxRows Then ApSv.HandleDALIsMaxRows?.Invoke(cachedItem)

			' The caller gets a copy filtered by IssueID and MachineID, while the cached entry
			' keeps its full table.
			Return cachedItem.ApplyLinq(IssueID, MachineID)

		Finally
			' Runs on every exit, including cache hits and early returns.
			ApSv.HideDALHourGlass?.Invoke()
		End Try

	End Function
End Class
End Namespace
