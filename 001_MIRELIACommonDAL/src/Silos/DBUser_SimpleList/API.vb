' Reads the DBUser simple list through a stored procedure and keeps each result in an in-memory
' list of CacheItem objects. Get first drops expired items. It then looks for a cached item it can
' reuse, checking the newest first. Only on a miss does it open a connection with the credentials
' passed to the constructor, load a DataTable, cap its rows and cache it. Hits and fresh loads
' alike are narrowed by ApplyLinq using the requested flags, and the hour-glass callbacks on APSV
' surround the work.
Namespace Silos.DBUser_SimpleList
	Public Class API
		''' <summary>
		''' Set once by the constructor and used to open a connection on each cache miss.
		''' </summary>
		Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

		''' <summary>
		''' This is an instance property, so each API object keeps its own cache. Friend access lets
		''' code in the same assembly, such as the CacheExpiry routines, clear it.
		''' </summary>
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "DBUser_SimpleList"

		Public Sub New(appDbCredentials As Framework.AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' True only when exactly one cached item carries this ID. IDs are Date.Now.Ticks values
		''' taken at load time.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		''' <summary>
		''' A Boolean defaulted to Nothing is False, so an omitted flag cannot be told apart from an
		''' explicit False.
		''' </summary>
		Public Function [Get](
				Optional IsActive As Boolean = Nothing,
				Optional IsEngineer As Boolean = Nothing,
				Optional IsRelationshipContact As Boolean = Nothing
		) As CacheItem
			Dim cacheItem As New CacheItem(IsActive, IsEngineer, IsRelationshipContact)
			cacheItem.ProcName = "usp_Permissions_GetDBUser_SimpleList"
			cacheItem.RootName = "DBUser_SimpleList"
			cacheItem.RootDisplayName = "DBUser_SimpleList"

			' Stays Nothing and is passed to Finalise as is.
			Dim webUserName As String = Nothing

			' Updated on every call, including calls served from the cache.
			Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try
				'Dec 2020 - Version 2.1.45 - Remove Expired Cache Items
				For index As Integer = 1 To CacheItemList.Count
					Dim x As CacheItem = Nothing
					If CacheItemList.TryTake(x) AndAlso x.ExpiryDateTime > Date.Now Then CacheItemList.Add(x)
				Next

				'Sort the cache list in Desc order of ExpiryDateTime in order to read latest cached
				'items first. This maximises the chance of finding a matching cache item.
				For Each item As CacheItem In CacheItemList.OrderByDescending(Function(sortitem) sortitem.ExpiryDateTime)
					' A truncated item is reused only when every flag matches exactly, because its
					' capped table may lack rows that another filter needs.
					If item.IsMaxRows Then
						If Not Common.Helpers.GeneralHelpers.ExactMatch(
									item.IsActive, IsActive) Then Continue For
						If Not Common.Helpers.GeneralHelpers.ExactMatch(
									item.IsEngineer, IsEngineer) Then Continue For
						If Not Common.Helpers.GeneralHelpers.ExactMatch(
									item.IsRelationshipContact, IsRelationshipContact) Then Continue For
						cacheItem = item
						Exit For
					Else
						' A full, untruncated item is skipped only when one of its flags is True
						' and the requested flag differs. An item with every flag False can serve
						' any request, and ApplyLinq narrows it afterwards.
						If item.IsActive AndAlso
								Not item.IsActive = IsActive Then Continue For
						If item.IsEngineer AndAlso
								Not item.IsEngineer = IsEngineer Then Continue For
						If item.IsRelationshipContact AndAlso
								Not item.IsRelationshipContact = IsRelationshipContact Then Continue For
						cacheItem = item
						Exit For
					End If
				Next
				' Items are added to the cache only after MasterData is set, so Nothing here means
				' no cached item matched.
				If cacheItem.MasterData Is Nothing Then
					' This ticks value becomes the ID that CacheExists looks up.
					cacheItem.CacheItemID = Date.Now.Ticks

					' The same key is used to fetch the timeout, the cache lifetime and the row
					' cap.
					cacheItem.QueryTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(21140)
					cacheItem.CacheExpiryMins = Common.Helpers.APSV.DataLayer.GetCacheExpiryMins(21140)
					cacheItem.MaxRows = Common.Helpers.APSV.DataLayer.GetMaxRows(21140)

					Dim appDB As New Framework.Connection()
					Dim sqlcmd As SqlClient.SqlCommand
					Dim sqlda As New SqlClient.SqlDataAdapter()
					Dim dtbl As New DataTable()

					Dim startdatetimeticks As Long = Date.Now.Ticks

					cacheItem.Parameters = cacheItem.SQLParameters

					Try
						Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
						If Not appDB.OpenConn(_appDbCredentials.Server,
																	_appDbCredentials.Database,
																	_appDbCredentials.UserName,
																	_appDbCredentials.Password) Then
							' A failed open becomes an exception, which the general Catch passes
							' to Finalise.
							Throw New Exception(appDB.ConnectionError)
						End If
						sqlcmd = New SqlClient.SqlCommand() With {
							.Connection = appDB.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = cacheItem.QueryTimeout,
							.CommandText = cacheItem.ProcName
						}
						sqlcmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
						sqlda.SelectCommand = sqlcmd

						dtbl.BeginLoadData()
						sqlda.Fill(dtbl)
						dtbl.EndLoadData()

						Dim intRows As Integer = dtbl.Rows.Count
						' Example: with MaxRows 500 and 620 rows returned, the first 500 are kept
						' and IsMaxRows is set. With MaxRows 0 or below, Clone keeps the columns
						' but no rows.
						If intRows > cacheItem.MaxRows Then
							cacheItem.IsMaxRows = True
							dtbl = If(cacheItem.MaxRows <= 0, dtbl.Clone(), dtbl.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable)
						End If

						cacheItem.MasterData = dtbl

						' Only the success path adds to the cache, so failed loads are never
						' reused.
						CacheItemList.Add(cacheItem)

						cacheItem.Finalise(
							webUserName,
							startdatetimeticks,
							Nothing,
							Nothing,
							Nothing,
							False
						)

					Catch sqlexp As SqlClient.SqlException
						cacheItem.Finalise(
							webUserName,
							startdatetimeticks,
							Nothing,
							Nothing,
							sqlexp,
							False
						)
					Catch exp As Exception
						cacheItem.Finalise(
							webUserName,
							startdatetimeticks,
							Nothing,
							exp,
							Nothing,
							False
						)
					Finally
						appDB?.CloseConn()
						appDB.Dispose()
						sqlda.Dispose()
					End Try

					' On failure the item is returned unfiltered and uncached, without the
					' max-rows handler or ApplyLinq.
					If Not cacheItem.Success Then
						Return cacheItem
					End If

				End If

				If cacheItem.IsMaxRows Then
					' Runs on cache hits as well as fresh loads whenever the data was capped.
					Common.Helpers.APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
				End If

				' Filters the cached table by the requested flags, so a broader cached item still
				' returns only the matching rows.
				Return cacheItem.ApplyLinq(
					IsActive,
					IsEngineer,
					IsRelationshipContact
				)
			Finally
				' Runs on every exit, including early returns, errors and cache hits where Show
				' was never invoked.
				Common.Helpers.APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function
	End Class
	Public Class CacheExpiry
	End Class
End Namespace
