' Gives access to machine model records through stored procedures, and keeps an in-memory cache of
' past query results. Get first drops expired cache entries and looks for a cached result that can
' serve the request; only on a miss does it query the database, trim the rows to a configured
' maximum and cache the table. Every path then filters the data to the caller's arguments. Save
' and Delete run their procedures directly and then expire related cache. All methods update
' APSV.LastActivityDateTime, show and hide the APSV hourglass callbacks, and read timeout, expiry
' and row limits from APSV.DataLayer by a fixed procedure number.
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.MachineModel
	Public Class API
#Region "Private Members"
		Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region

#Region "Internal Properties"
		''' <summary>
		''' Shared by all Get calls on this instance; BlockingCollection makes the take-and-re-add
		''' expiry sweep safe while other threads add results.
		''' </summary>
		Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "MachineModel"
#End Region

#Region "Public Properties"
		''' <summary>
		''' Default property, so a caller can write api(id); it returns False both when no item has
		''' the ID and when two or more share it.
		''' </summary>
		Default Public Overloads ReadOnly Property CacheExists(id As Int64) As Boolean
			Get
				CacheExists = CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property
#End Region

#Region "Constructor"
		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub
#End Region

#Region "Data Access"
		Public Function [Get](Optional DBSearchText As String = Nothing, Optional IsActive As Boolean = Nothing, Optional MachineModelID As Integer? = Nothing, Optional MachineRangeID As Integer? = Nothing) As CacheItem
			Dim Results As New CacheItem(DBSearchText, IsActive, MachineModelID, MachineRangeID) With
					{
							.ProcName = "usp_GetMachineModel",
							.RootName = "MachineModel",
							.RootDisplayName = "MachineModel"
					}

			Dim webUserName As String = Nothing

			Const procID As Int32 = 2185

			APSV.LastActivityDateTime = Date.Now

			Try
				'first expire any expired cache items...
				For takeIndex As Integer = 1 To CacheItemList.Count
					Dim takenItem As CacheItem = Nothing
					If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
				Next

				' Walks entries with the latest expiry first, so the most recently cached match
				' wins.
				For Each item In CacheItemList.OrderByDescending(Function(cached) cached.ExpiryDateTime)
					' A truncated result lacks rows, so it is reused only when every filter
					' matches exactly.
					If item.IsMaxRows Then
						If item.DBSearchText.ExactMatch(DBSearchText) AndAlso
								item.IsActive.ExactMatch(IsActive) AndAlso
								item.MachineModelID.ExactMatch(MachineModelID) AndAlso
								item.MachineRangeID.ExactMatch(MachineRangeID) Then
							Results = item
							Exit For
						End If
					Else
						' Search text must always match exactly, because it was applied by the
						' procedure and the local filter cannot redo it.
						If Not item.DBSearchText = DBSearchText Then
							Continue For
						End If

						' A cached entry built with IsActive False can serve either value, and
						' ApplyLinq narrows it later; one built with True serves only True.
						If item.IsActive AndAlso Not item.IsActive = IsActive Then
							Continue For
						End If

						' A cached entry with no MachineModelID can serve any model ID, e.g. a
						' request for model 5 is cut from it by ApplyLinq.
						If item.MachineModelID.HasValue AndAlso Not item.MachineModelID.ExactMatch(MachineModelID) Then
							Continue For
						End If

						If item.MachineRangeID.HasValue AndAlso Not item.MachineRangeID.ExactMatch(MachineRangeID) Then
							Continue For
						End If

						Results = item
						Exit For
					End If
				Next

				' MasterData is still Nothing only when no cached entry was chosen.
				If Results.MasterData Is Nothing Then
					' Clock ticks act as the cache ID, which CacheExists looks up.
					Results.CacheItemID = Date.Now.Ticks
					Results.QueryTimeout = APSV.DataLayer.GetQueryTimeout(procID)
					Results.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(procID)
					Results.MaxRows = APSV.DataLayer.GetMaxRows(procID)

					Dim conn As New Connection

					Dim cmd As SqlCommand
					Dim da As New SqlDataAdapter
					Dim dt As New DataTable
					Dim QueryTime As Int64 = Date.Now.Ticks

					Results.Parameters = Results.SQLParameters

					Try
						APSV.ShowDALHourGlass?.Invoke()

						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)
						cmd = New SqlCommand With {
								.Connection = conn.Conn,
								.CommandType = CommandType.StoredProcedure,
								.CommandTimeout = Results.QueryTimeout,
								.CommandText = Results.ProcName
						}
						cmd.Parameters.AddRange(Results.SQLParameters.ToArray)
						da.SelectCommand = cmd
						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						Dim Rows = dt.Rows.Count

						' When MaxRows has no value, the comparison gives Nothing and no trimming
						' occurs. Example: MaxRows 500 and 620 rows keeps the first 500 and flags
						' IsMaxRows.
						If Rows > Results.MaxRows Then
							Results.IsMaxRows = True
							' A limit of zero or less keeps an empty clone with the columns
							' intact, where Take would have yielded nothing to copy.
							dt = If(Results.MaxRows.Value <= 0, dt.Clone(), dt.AsEnumerable.Take(Results.MaxRows.Value).CopyToDataTable)
						End If

						Results.MasterData = dt

						' Only a result that filled without an exception reaches the cache.
						CacheItemList.Add(Results)

						Results.Finalise(webUserName, QueryTime, Nothing, Nothing, Nothing, False)
					Catch sqlEx As SqlException
						Results.Finalise(webUserName, QueryTime, Nothing, Nothing, sqlEx, False)
					Catch ex As Exception
						Results.Finalise(webUserName, QueryTime, Nothing, ex, Nothing, False)
					Finally
						conn?.CloseConn()
						conn.Dispose()
						da.Dispose()
					End Try

					' A failed query is returned without filtering or max-rows handling.
					If Not Results.Success Then Return Results

				End If

				' Runs for cache hits as well, so the handler sees every truncated result.
				If Results.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(Results)

				' The data is filtered here every time, which is what lets broader cached entries
				' serve narrower requests.
				Return Results.ApplyLinq(IsActive, MachineModelID, MachineRangeID)

			Finally
				' Runs on every path, including cache hits where the hourglass was never shown.
				APSV.HideDALHourGlass?.Invoke()

			End Try

		End Function

		''' <summary>
		''' MachineModelID is passed in and out, and the procedure's returned ID becomes the
		''' result's ReturnValue.
		''' </summary>
		Public Overloads Function Save(IsActive As Boolean, MachineModelID As Integer?, MachineModelNumber As String, MachineRangeID As Integer?) As ProcResult
			Const procID As Integer = 2187

			Dim Parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing

			APSV.LastActivityDateTime = Date.Now

			Try
				Parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
				Parameters.Add(ParameterHelper.CreateParameter("MachineModelID", SqlDbType.Int, ParameterDirection.InputOutput, MachineModelID))
				Parameters.Add(ParameterHelper.CreateParameter("MachineModelNumber", SqlDbType.VarChar, ParameterDirection.Input, MachineModelNumber))
				Parameters.Add(ParameterHelper.CreateParameter("MachineRangeID", SqlDbType.Int, ParameterDirection.Input, MachineRangeID))
				Dim Result As New ProcResult With {
						.ProcName = "usp_SaveMachineModel",
						.RootName = "MachineModel",
						.Parameters = Parameters,
						.ProcType = ProcType.SAVE
				}

				APSV.ShowDALHourGlass?.Invoke()

				Dim Conn As New Connection
				Dim cmd As SqlCommand
				Dim QueryTime As Int64 = Date.Now.Ticks

				Try
					If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
					cmd = New SqlCommand With {
							.Connection = Conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = APSV.DataLayer.GetQueryTimeout(procID),
							.CommandText = Result.ProcName
					}
					cmd.Parameters.AddRange(Parameters.ToArray)
					cmd.ExecuteNonQuery()

					' The parameter is found by the name "@MachineModelID", so it must match the
					' name given by CreateParameter; an empty output counts as a failure.
					If cmd.Parameters("@MachineModelID").Value Is DBNull.Value Then Throw New Exception("No value was returned for MachineModelID")
					Result.ReturnValue = DirectCast(cmd.Parameters("@MachineModelID").Value, Integer?)

					Result.Finalise(webUserName, QueryTime, Nothing, Nothing, Nothing, False)
				Catch ex As SqlException
					Result.Finalise(webUserName, QueryTime, Nothing, Nothing, ex, False)
				Catch ex As Exception
					Result.Finalise(webUserName, QueryTime, Nothing, ex, Nothing, False)
				Finally
					' Cached results are expired whether the save worked or not, so later Get
					' calls query the database again.
					CacheExpiry.ExpireSaveRelatedCache()
					Conn?.CloseConn()
					Conn.Dispose()
				End Try

				Return Result
			Finally
				APSV.HideDALHourGlass?.Invoke()

			End Try
		End Function

		''' <summary>
		''' Follows the same path as Save, but with a single input parameter and no returned value.
		''' </summary>
		Public Function Delete(MachineModelID As Integer?) As ProcResult
			Const procID As Integer = 2183

			Dim Parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing

			APSV.LastActivityDateTime = Date.Now

			Try
				Parameters.Add(ParameterHelper.CreateParameter("MachineModelID", SqlDbType.Int, ParameterDirection.Input, MachineModelID))

				Dim Result As New ProcResult With {
						.ProcName = "usp_DeleteMachineModel",
						.RootName = "MachineModel",
						.Parameters = Parameters,
						.ProcType = ProcType.DELETE
				}

				APSV.ShowDALHourGlass?.Invoke()

				Dim Conn As New Connection
				Dim cmd As SqlCommand
				Dim QueryTime As Int64 = Date.Now.Ticks

				Try
					If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
					cmd = New SqlCommand With {
							.Connection = Conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = APSV.DataLayer.GetQueryTimeout(procID),
							.CommandText = Result.ProcName
					}
					cmd.Parameters.AddRange(Parameters.ToArray)
					cmd.ExecuteNonQuery()
					Result.Finalise(webUserName, QueryTime, Nothing, Nothing, Nothing, False)
				Catch ex As SqlException
					Result.Finalise(webUserName, QueryTime, Nothing, Nothing, ex, False)
				Catch ex As Exception
					Result.Finalise(webUserName, QueryTime, Nothing, ex, Nothing, False)
				Finally
					' As in Save, related cache is expired even when the delete failed.
					CacheExpiry.ExpireDeleteRelatedCache()
					Conn?.CloseConn()
					Conn.Dispose()
				End Try

				Return Result
			Finally
				APSV.HideDALHourGlass?.Invoke()

			End Try
		End Function
#End Region

	End Class
End Namespace
