' Returns machine issues for an optional job id and machine id, serving them from an in-memory
' cache when it can. Get first drops expired cache entries. It then looks for a live entry whose
' two keys match exactly, newest expiry first. If there is none, it runs usp_GetMachineIssue,
' trims the rows to the configured maximum, and caches the item before finalising it. A failed
' query returns early without being cached. Truncated results trigger the max-rows callback on
' both fresh and cached hits.
Imports System.Collections.Concurrent
Imports System.Data
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.MachineIssue

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "MachineIssue"

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Get](Optional ByVal JobID As Integer? = Nothing, Optional ByVal MachineID As Integer? = Nothing) As CacheItem

			Dim result As New CacheItem(JobID, MachineID)
			result.ProcName = "usp_GetMachineIssue"
			result.RootName = "MachineIssue"
			result.RootDisplayName = "MachineIssue"

			Dim webUserName As String = Nothing

			APSV.LastActivityDateTime = Date.Now()

			Try

				' The loop count is read once. Each pass takes one entry and puts it back only if
				' it has not expired. For example, with three entries and one expired, two remain
				' afterwards and each entry is visited once.
				For i As Integer = 1 To CacheItemList.Count
					Dim resultItem As CacheItem = Nothing
					If CacheItemList.TryTake(resultItem) AndAlso resultItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(resultItem)
				Next

				' ********************************************************
				' Note: last in, first served. So new caches override old ones
				' ********************************************************
				For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					' Both branches accept an entry only when JobID and MachineID both match
					' exactly.
					If cachedItem.IsMaxRows Then
						If GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) _
					AndAlso GeneralHelpers.ExactMatch(cachedItem.MachineID, MachineID) _
			 Then
							' The cached item replaces the freshly built one entirely, including
							' its timings and result state.
							result = cachedItem
							Exit For
						End If
					Else
						If GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) = False Then
							Continue For
						End If

						If GeneralHelpers.ExactMatch(cachedItem.MachineID, MachineID) = False Then
							Continue For
						End If

						result = cachedItem
						Exit For
					End If
				Next

				' MasterData is set only when a fetch completes, so Nothing here means no cached
				' entry matched.
				If (result.MasterData Is Nothing) Then

					' The tick count becomes the id that CacheExists searches for.
					result.CacheItemID = Date.Now.Ticks
					result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2304)
					result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2304)
					result.MaxRows = APSV.DataLayer.GetMaxRows(2304)

					Dim conn As New Connection()
					Dim cmd As SqlCommand
					Dim dataAdapter As New SqlDataAdapter()
					Dim dataTable As New DataTable()
					Dim startTick As Long = Date.Now().Ticks

					' Parameters keeps one parameter set for the result, while the command below
					' reads SQLParameters again and gets its own separate set.
					result.Parameters = result.SQLParameters

					Try

						APSV.ShowDALHourGlass?.Invoke()

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New SqlCommand() With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = result.QueryTimeout,
						.CommandText = result.ProcName
					}

						cmd.Parameters.AddRange(result.SQLParameters.ToArray)
						dataAdapter.SelectCommand = cmd

						dataTable.BeginLoadData()
						dataAdapter.Fill(dataTable)
						dataTable.EndLoadData()

						Dim rowCount As Integer = dataTable.Rows.Count
						' Example: MaxRows 500 and 620 rows returned keeps the first 500 and sets
						' IsMaxRows. With MaxRows 0 and any rows, an empty table with the same columns
						' is kept.
						If rowCount > result.MaxRows Then
							result.IsMaxRows = True
							dataTable = If(result.MaxRows <= 0, dataTable.Clone(), dataTable.AsEnumerable().Take(result.MaxRows).CopyToDataTable())
						End If

						result.MasterData = dataTable
						' The item is cached only after Fill succeeds and before Finalise runs.
						CacheItemList.Add(result)

						result.Finalise(webUserName, startTick, Nothing, Nothing, Nothing, False)
					Catch ex As SqlException
						result.Finalise(webUserName, startTick, Nothing, Nothing, ex, False)
					Catch ex As Exception
						result.Finalise(webUserName, startTick, Nothing, ex, Nothing, False)
					Finally
						If (Not conn Is Nothing) Then
							conn.CloseConn()
						End If
						conn.Dispose()
						dataAdapter.Dispose()
					End Try

					' A failed query returns here and skips the max-rows callback.
					If (Not result.Success) Then
						Return result
					End If

				End If

				' Also fires for cached hits whose flag was set when they were first fetched.
				If result.IsMaxRows Then
					APSV.HandleDALIsMaxRows?.Invoke(result)
				End If

				Return result
			Finally
				' Runs on every exit, although Show is called only on the query path.
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function

	End Class
End Namespace
