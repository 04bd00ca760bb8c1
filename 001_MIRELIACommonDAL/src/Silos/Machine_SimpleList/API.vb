Namespace Silos.Machine_SimpleList
	Public Class API

		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

#Region " Properties "
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)

		Friend Property CacheName As String

		''' <summary>
		''' Indicates whether exactly one cache item with the specified ID exists.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' Returns False both when no item carries the ID and when more than one does.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property
#End Region

#Region " Constructors "
		''' <summary>
		''' API to retrieve data from the Machine_SimpleList silo.
		''' </summary>
		Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
			MyBase.New()

			'Initializes behavior settings for child API that manages/finalises request criteria, cache indexation, cache list updates, caching of cache item lists, etc.
			Me.CacheName = "Machine_SimpleList"

			'Establishes the application database.
			_appDbCredentials = appDbCredentials
		End Sub
#End Region

#Region " Public Methods "
		''' <summary>
		''' Returns a filtered CacheItem of Machine_SimpleList master data using ... criteria, based on a specified set of Machine_SimpleList-specific parameters.
		''' </summary>
		Public Function [Get](Optional ByVal ClientID As Integer? = Nothing,
																											Optional ByVal IsConfirmedOrder As Boolean = Nothing,
																											Optional ByVal MachineID As Integer? = Nothing,
																											Optional ByVal MachineRangeID As Integer? = Nothing) As CacheItem
			'Returns an existing item from the cache if it already exists for this criteria.
			Dim returnCacheItem As CacheItem = Nothing

			'Initializes a cache item.
			returnCacheItem = New CacheItem(ClientID, IsConfirmedOrder, MachineID, MachineRangeID) With {
				.ProcName = "usp_GetMachine_SimpleList",
				.RootName = "Machine_SimpleList",
				.RootDisplayName = "Machine_SimpleList"}

			Dim webUserName As String = Nothing

			' Set before the cache lookup, so a call served from the cache also counts as
			' activity.
			MIRELIA.Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try
				'Expires any reference items that have exceeded their predefined period of elapsed time.
				For itemIndex As Integer = 1 To CacheItemList.Count
					Dim takenItem As CacheItem = Nothing
					If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(takenItem)
				Next

				'Determines whether we can simply return an existing item in the cache that already has the corresponding item ID.
				For Each existingItem In Me.CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
					With existingItem
						' A truncated item holds only the first MaxRows rows, so it can serve only
						' a request with exactly the same criteria. Narrowing it to another filter
						' could miss rows that were cut off.
						If .IsMaxRows Then
							If Not MIRELIA.Common.Helpers.GeneralHelpers.ExactMatch(.ClientID, ClientID) Then Continue For
							If Not MIRELIA.Common.Helpers.GeneralHelpers.ExactMatch(.IsConfirmedOrder, IsConfirmedOrder) Then Continue For
							If Not MIRELIA.Common.Helpers.GeneralHelpers.ExactMatch(.MachineID, MachineID) Then Continue For
							If Not MIRELIA.Common.Helpers.GeneralHelpers.ExactMatch(.MachineRangeID, MachineRangeID) Then Continue For
							returnCacheItem = existingItem
							Exit For
						Else
							' A complete item cached with a null criterion holds rows for every
							' value of that column, so it can serve any requested value. ApplyLinq
							' then narrows the rows. IsConfirmedOrder is never filtered
							' afterwards, so it must always match.
							If .ClientID IsNot Nothing Then If Not MIRELIA.Common.Helpers.GeneralHelpers.ExactMatch(.ClientID, ClientID) Then Continue For
							If Not (.IsConfirmedOrder = IsConfirmedOrder) Then Continue For
							If .MachineID IsNot Nothing Then If Not MIRELIA.Common.Helpers.GeneralHelpers.ExactMatch(.MachineID, MachineID) Then Continue For
							If .MachineRangeID IsNot Nothing Then If Not MIRELIA.Common.Helpers.GeneralHelpers.ExactMatch(.MachineRangeID, MachineRangeID) Then Continue For
							returnCacheItem = existingItem
							Exit For
						End If
					End With
				Next

				' MasterData is still Nothing only when no cached item matched and the new item
				' built above is kept.
				If returnCacheItem.MasterData Is Nothing Then
					'Initializes the cache item's secondary key indicator and retrieval parameters if it was not found in the cache.
					With returnCacheItem
						' Creation ticks serve as the ID. Two items created within the same tick
						' share one ID, and CacheExists then reports False for it.
						.CacheItemID = Date.Now.Ticks
						.QueryTimeout = MIRELIA.Common.Helpers.APSV.DataLayer.GetQueryTimeout(15134)
						.CacheExpiryMins = MIRELIA.Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(15134)
						.MaxRows = MIRELIA.Common.Helpers.APSV.DataLayer.GetMaxRows(15134)
					End With

					'Views the cache item and sets local private variables which pertain to its filtration criteria.
					Dim dbConnection As New DAL.Framework.Connection
					Dim selectCommand As SqlClient.SqlCommand
					Dim adapter As New SqlClient.SqlDataAdapter
					Dim resultTable As New DataTable
					Dim dalTimer As Long = Date.Now.Ticks

					With returnCacheItem
						.Parameters = .SQLParameters
					End With

					Try
						' Shown only when the database is hit. The outer Finally hides it on every
						' path, including cache hits.
						MIRELIA.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

						If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							'Throws an exception error if a database connection could not be established.
							Throw New Exception(dbConnection.ConnectionError)
						End If

						'Links and configures the command class to the same connection and references to the desired procedure and its parameter values.
						selectCommand = New SqlClient.SqlCommand With {
							.Connection = dbConnection.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = returnCacheItem.QueryTimeout,
							.CommandText = returnCacheItem.ProcName}

						selectCommand.Parameters.AddRange(returnCacheItem.SQLParameters.ToArray())

						adapter.SelectCommand = selectCommand

						'Retrieves the data specified for each table.
						resultTable.BeginLoadData()
						adapter.Fill(resultTable)
						resultTable.EndLoadData()

						' Example: MaxRows 500 and 620 rows returned sets the flag and keeps the
						' first 500 rows in procedure order. Exactly 500 rows is not flagged.
						If resultTable.Rows.Count > returnCacheItem.MaxRows Then
							returnCacheItem.IsMaxRows = True
							resultTable = If(returnCacheItem.MaxRows <= 0, resultTable.Clone(), resultTable.AsEnumerable.Take(returnCacheItem.MaxRows).CopyToDataTable)
						End If

						'Binds each table of data to a broader, aggregated data set.
						returnCacheItem.MasterData = resultTable
						' Cached only after a successful fill, so a failed call is never cached
						' and the next call queries again.
						Me.CacheItemList.Add(returnCacheItem)

						returnCacheItem.Finalise(webUserName, dalTimer, Nothing, Nothing, Nothing, Nothing)

					Catch ex As SqlClient.SqlException
						' SqlException goes into its own Finalise argument, separate from other
						' exceptions.
						returnCacheItem.Finalise(webUserName, dalTimer, Nothing, Nothing, ex, Nothing)

					Catch ex As Exception
						returnCacheItem.Finalise(webUserName, dalTimer, Nothing, ex, Nothing, Nothing)

					Finally
						' Runs on success and failure, so the connection is closed even when the
						' fill throws.
						If dbConnection IsNot Nothing Then dbConnection.CloseConn()
						dbConnection.Dispose()
						adapter.Dispose()

					End Try

					' On failure the unfiltered item is returned, skipping both the max-rows
					' handler and ApplyLinq.
					If Not returnCacheItem.Success Then
						'Returns a failure message if the server call was not successful.
						Return returnCacheItem
					End If
				End If

				' Raised for fresh fetches and for cache hits on a truncated item alike.
				If returnCacheItem.IsMaxRows Then MIRELIA.Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(returnCacheItem)

				'Retrieves the relevant records via LINQ and returns the requested item.
				Return returnCacheItem.ApplyLinq(ClientID, MachineID, MachineRangeID)

			Finally
				' Runs on every exit, including cache hits where the hourglass was never shown.
				MIRELIA.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

			End Try
		End Function
#End Region

	End Class
End Namespace
