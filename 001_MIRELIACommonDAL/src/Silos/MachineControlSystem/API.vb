' Reads, saves and deletes machine control system records through stored procedures, and keeps
' read results in a per-instance in-memory cache. Get first drops expired cache entries, then
' looks for an entry that can answer the requested filters; only on a miss does it open a
' connection, fill a DataTable, trim it to the configured row limit and add it to the cache, and
' it then hands the caller's filters to ApplyLinq. Save and Delete run their procedure directly
' and, whether or not it succeeds, call CacheExpiry, which empties this cache and many related
' data-layer caches so that later reads go back to the database. Database failures are recorded on
' the returned object through Finalise rather than thrown.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.MachineControlSystem
	Public Class API

		''' <summary>
		''' Supplies the server, database and login for every connection opened by Get, Save and
		''' Delete.
		''' </summary>
		Private ReadOnly _appDbCredentials As AppDBCredentials

		Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' CacheExpiry empties this list through the shared data layer, so its contents can change
		''' outside Get.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "MachineControlSystem"

		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' Returns True only when exactly one cached entry carries the ID; zero or several
				' matches give False.
				Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
			End Get
		End Property

		''' <summary>
		''' IsActive defaults to False. The filters are used twice: once to pick a cache entry and
		''' again in ApplyLinq on the chosen entry.
		''' </summary>
		Public Function [Get](Optional IsActive As Boolean = Nothing,
		                      Optional MachineControlSystemID As Integer? = Nothing) As CacheItem

			' Starts as a blank candidate that carries the filters. A cache hit replaces it, and a
			' MasterData that is still Nothing afterwards marks a miss.
			Dim currentCacheItem As New CacheItem(
				IsActive:=IsActive,
				MachineControlSystemID:=MachineControlSystemID
			)

			currentCacheItem.ProcName = "usp_GetMachineControlSystem"

			currentCacheItem.RootName = "MachineControlSystem"
			currentCacheItem.RootDisplayName = "MachineControlSystem"

			Dim webUserName As String = Nothing

			' Updated on every call, including calls answered from the cache.
			Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try

				'Clear out old Cache Items'

				For i As Integer = 1 To CacheItemList.Count
					' Takes and re-adds each entry once, because the bound is the count before the
					' loop starts. An entry is put back only if its expiry is still in the future,
					' so 3 entries with one expired end as 2.
					Dim takenItem As CacheItem = Nothing
					If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
				Next

				'Check CacheItems for a matching item'

				For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
					' A truncated entry lacks the rows beyond MaxRows, so it may only answer the
					' exact filters it was fetched with. Newer entries are tried first.
					If item.IsMaxRows Then
						If Common.Helpers.GeneralHelpers.ExactMatch(item.IsActive, IsActive) AndAlso Common.Helpers.GeneralHelpers.ExactMatch(item.MachineControlSystemID, MachineControlSystemID) Then
							currentCacheItem = item
							Exit For
						End If
					Else
						' A complete entry can serve a narrower request, but one that holds only
						' active rows cannot answer a request with IsActive False.
						If item.IsActive = True And IsActive = False Then
							Continue For
						End If
						' An entry fetched without an ID filter matches any requested ID. One
						' fetched for an ID is reused only when ExactMatch accepts the pair.
						If item.MachineControlSystemID.HasValue Then
							If Not Common.Helpers.GeneralHelpers.ExactMatch(item.MachineControlSystemID, MachineControlSystemID) Then
								Continue For
							End If
						End If
						currentCacheItem = item
						Exit For
					End If
				Next

				If IsNothing(currentCacheItem.MasterData) Then

					'Not in Local Cache, new data needs to be retrieved'

					currentCacheItem.CacheItemID = Date.Now.Ticks
					' Timeout, cache lifetime and row limit all come from data-layer settings
					' under the same key.
					currentCacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(2193)
					currentCacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(2193)
					currentCacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(2193)

					Dim conn As New Connection
					Dim cmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable

					' Tick count passed to Finalise along with the outcome.
					Dim startDateTime As Long = Date.Now.Ticks

					currentCacheItem.Parameters = currentCacheItem.SQLParameters

					Try
						Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

						If conn.OpenConn(_appDbCredentials.Server,
						                        _appDbCredentials.Database,
						                        _appDbCredentials.UserName,
						                        _appDbCredentials.Password) = False Then
							' A failed open becomes an exception that the Catch below records, so
							' the caller receives a failed item instead of an exception.
							Throw New Exception(conn.ConnectionError)
						End If

						cmd = New SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = currentCacheItem.QueryTimeout,
							.CommandText = currentCacheItem.ProcName
						}

						cmd.Parameters.AddRange(currentCacheItem.SQLParameters.ToArray)

						da.SelectCommand = cmd
						' BeginLoadData suspends notifications, index upkeep and constraints while
						' Fill loads rows. EndLoadData restores them.
						dt.BeginLoadData()

						da.Fill(dt)

						dt.EndLoadData()

						Dim finalCount As Integer = dt.Rows.Count

						If finalCount > currentCacheItem.MaxRows Then
							currentCacheItem.IsMaxRows = True
							' For example, with MaxRows 500 and 620 rows returned, the first 500
							' are kept and IsMaxRows is set. If MaxRows is 0, an empty table with the
							' same columns is kept.
							dt = If(CInt(currentCacheItem.MaxRows) <= 0, dt.Clone(), dt.AsEnumerable.Take(CInt(currentCacheItem.MaxRows)).CopyToDataTable)
						End If

						' These steps run only after Fill succeeds, so a failed query leaves
						' nothing cached and the next call queries again.
						currentCacheItem.MasterData = dt

						CacheItemList.Add(currentCacheItem)

						currentCacheItem.Finalise(webUserName, startDateTime, Nothing, Nothing, Nothing, False)

					Catch sqlex As SqlException
						currentCacheItem.Finalise(webUserName, startDateTime, Nothing, Nothing, sqlex, False)
					Catch ex As Exception
						currentCacheItem.Finalise(webUserName, startDateTime, Nothing, ex, Nothing, False)
					Finally
						conn?.CloseConn()
						conn.Dispose()
						da.Dispose()
					End Try

					' A failed fetch is returned as-is, skipping the max-rows handler and
					' ApplyLinq.
					If currentCacheItem.Success = False Then
						Return currentCacheItem
					End If
				End If

				' Runs for both freshly fetched and cached truncated entries, so the callback
				' fires on every such read.
				If currentCacheItem.IsMaxRows Then
					Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(currentCacheItem)
				End If

				' The cached entry may be broader than the request, so the caller's filters are
				' applied here before returning.
				Return currentCacheItem.ApplyLinq(
					IsActive,
					MachineControlSystemID
				)

			Finally
				' Runs on every exit, including cache hits where the show callback was never
				' invoked.
				Common.Helpers.APSV.HideDALHourGlass?.Invoke()

			End Try

		End Function

		''' <summary>
		''' MachineControlSystemID goes in and comes back out; the value the procedure leaves in it
		''' becomes ReturnValue.
		''' </summary>
		Public Function Save(IsActive As Boolean, MachineControlSystemID As Integer?, MachineControlSystemName As String) As ProcResult

			Dim parameters As New List(Of SqlParameter)

			Dim webUserName As String = Nothing

			Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try

				parameters.Add(ParameterHelper.CreateParameter("IsActive", System.Data.SqlDbType.Bit, System.Data.ParameterDirection.Input, IsActive))
				' InputOutput direction lets the procedure write the record's ID back into this
				' parameter.
				parameters.Add(ParameterHelper.CreateParameter("MachineControlSystemID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, MachineControlSystemID))
				parameters.Add(ParameterHelper.CreateParameter("MachineControlSystemName", System.Data.SqlDbType.VarChar, System.Data.ParameterDirection.Input, MachineControlSystemName))

				Dim res As New ProcResult() With {
					.ProcName = "usp_SaveMachineControlSystem",
					.RootName = "MachineControlSystem",
					.Parameters = parameters,
					.ProcType = Enums.ProcType.SAVE
				}

				'Execute the stored procedure and set the return value

				Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim cmd As SqlCommand

				' Tick count passed to Finalise along with the outcome.
				Dim startDateTime As Long = Date.Now.Ticks

				Try
					If conn.OpenConn(_appDbCredentials.Server,
					                        _appDbCredentials.Database,
					                        _appDbCredentials.UserName,
					                        _appDbCredentials.Password) = False Then
						' The exception is caught below and recorded on res, so Save returns a
						' failed ProcResult instead of throwing.
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(2195),
						.CommandText = res.ProcName
					}

					cmd.Parameters.AddRange(parameters.ToArray)

					cmd.ExecuteNonQuery()

					' The lookup uses the @-prefixed name, so it relies on CreateParameter naming
					' the parameter that way. A DBNull output is turned into an exception that the
					' general Catch records as a failure.
					If cmd.Parameters("@MachineControlSystemID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for MachineControlSystemID")
					Else
						res.ReturnValue = CType(cmd.Parameters("@MachineControlSystemID").Value, Integer?)
					End If

					res.Finalise(webUserName, startDateTime, Nothing, Nothing, Nothing, False)

				Catch sqlex As SqlException
					res.Finalise(webUserName, startDateTime, Nothing, Nothing, sqlex, False)
				Catch ex As Exception
					res.Finalise(webUserName, startDateTime, Nothing, ex, Nothing, False)
				Finally
					' Sits in Finally, so related caches are emptied even when the save fails.
					CacheExpiry.ExpireSaveRelatedCache()
					conn?.CloseConn()
					conn.Dispose()
				End Try

				Return res

			Finally
				Common.Helpers.APSV.HideDALHourGlass?.Invoke()

			End Try

		End Function

		''' <summary>
		''' Only an input ID is sent, and no output is read back, so ReturnValue is left unset.
		''' </summary>
		Public Function Delete(MachineControlSystemID As Integer?) As ProcResult

			Dim parameters As New List(Of SqlParameter)

			Dim webUserName As String = Nothing

			Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try

				parameters.Add(ParameterHelper.CreateParameter("MachineControlSystemID", System.Data.SqlDbType.Int, System.Data.ParameterDirection.Input, MachineControlSystemID))

				Dim res As New ProcResult() With {
					.ProcName = "usp_DeleteMachineControlSystem",
					.RootName = "MachineControlSystem",
					.Parameters = parameters,
					.ProcType = Enums.ProcType.DELETE
				}


				'Execute the stored procedure

				Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection
				Dim cmd As SqlCommand

				Dim startDateTime As Long = Date.Now.Ticks

				Try
					If conn.OpenConn(_appDbCredentials.Server,
					                        _appDbCredentials.Database,
					                        _appDbCredentials.UserName,
					                        _appDbCredentials.Password) = False Then
						' A failed open is recorded on res by the Catch below rather than thrown
						' to the caller.
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New SqlCommand With {
						.Connection = conn.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(2190),
						.CommandText = res.ProcName
					}

					cmd.Parameters.AddRange(parameters.ToArray)

					cmd.ExecuteNonQuery()

					res.Finalise(webUserName, startDateTime, Nothing, Nothing, Nothing, False)

				Catch sqlex As SqlException
					res.Finalise(webUserName, startDateTime, Nothing, Nothing, sqlex, False)
				Catch ex As Exception
					res.Finalise(webUserName, startDateTime, Nothing, ex, Nothing, False)
				Finally
					' Sits in Finally, so related caches are emptied whether or not the delete
					' succeeded.
					CacheExpiry.ExpireDeleteRelatedCache()
					conn?.CloseConn()
					conn.Dispose()
				End Try

				Return res

			Finally
				Common.Helpers.APSV.HideDALHourGlass?.Invoke()

			End Try

		End Function

	End Class

	''' <summary>
	''' Empties cached read results that writes to machine control systems may make stale, including
	''' this class's own cache.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' Holds the same list of caches as ExpireDeleteRelatedCache, so a cache added to one list
		''' needs adding to the other to keep save and delete consistent.
		''' </summary>
		Public Shared Sub ExpireSaveRelatedCache()

			Common.Helpers.APSV.DataLayer.Issue.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Issue_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.IssueAction.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Machine.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Machine_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.MachineControlSystem.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.MachineIssue.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Part_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Timesheet.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.TimesheetList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

		End Sub

		''' <summary>
		''' Called from Delete's Finally block, after every delete attempt.
		''' </summary>
		Public Shared Sub ExpireDeleteRelatedCache()

			Common.Helpers.APSV.DataLayer.Issue.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Issue_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.IssueAction.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Machine.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Machine_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.MachineControlSystem.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.MachineIssue.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Part_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrder.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.Timesheet.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.TimesheetList.CacheItemList.Clear()
			Common.Helpers.APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
