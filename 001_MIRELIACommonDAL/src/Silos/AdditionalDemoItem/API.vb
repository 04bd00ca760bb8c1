' Reads, caches, saves and deletes AdditionalDemoItem rows through stored procedures. Get first
' drops expired entries from CacheItemList and reuses the newest cached item whose JobID matches.
' Only on a miss does it open a connection, fill a DataTable, trim it to MaxRows and add the
' result to the list. Save and Delete run a non-query procedure and record the outcome on a
' ProcResult through Finalise rather than throwing. They call the matching CacheExpiry routine
' from the Finally block of their database work. Get, Save and Delete each stamp
' APSV.LastActivityDateTime and invoke the hide hourglass callback on the way out, and the ?.
' calls make an unset callback a no-op.
Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.AdditionalDemoItem

Public Class API
  ''' <summary>
  ''' Connection details passed to every OpenConn call in this class; set once by the constructor.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  ' Property to maintain the cache
  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)

  Friend Property CacheName As String = "AdditionalDemoItem"

  ''' <summary>
  ''' Default property, so api(id) tests the cache. It is True only when exactly one cached item has
  ''' that CacheItemID, and zero or several matches give False. The ID is the Ticks value stamped
  ''' when Get fetched the data.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return (From item In CacheItemList
              Where item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ' Gets a record from the database, then locally sorts/ filters
  Public Function [Get](Optional ByVal JobID As Integer? = Nothing) As CacheItem
    ' The new item carries the requested JobID, so on a cache miss SQLParameters sends it to the
    ' procedure; on a hit this item is replaced by the cached instance.
    Dim cacheItem As CacheItem = New CacheItem(JobID)
    cacheItem.ProcName = "usp_GetAdditionalDemoItem"
    cacheItem.RootName = "AdditionalDemoItem"
    cacheItem.RootDisplayName = "AdditionalDemoItem"
    Dim webUserName As String = Nothing
    APSV.LastActivityDateTime = Date.Now

    ' There is no Catch at this level, so errors outside the inner Try, such as from the DataLayer
    ' settings calls, reach the caller; the Finally still hides the hourglass.
    Try  ' Show the hourglass

      ' Remove all the items which are out of date
      For index As Integer = 1 To CacheItemList.Count
        ' The loop count is read once, so each item present at the start is taken once, and the
        ' collection's default FIFO order puts kept items at the back. Example: three items with
        ' one expired leave two after three passes. An empty list skips the loop.
        Dim headItem As CacheItem = Nothing
        If CacheItemList.TryTake(headItem) AndAlso headItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(headItem)
      Next

      ' Get the most recent item
      For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
        ' Items are visited newest expiry first. The first whose JobID matches the request by
        ' GeneralHelpers.ExactMatch is reused in either branch, and the returned object is the
        ' cached instance itself.
        If cachedItem.IsMaxRows Then ' Get the most recent full set of data
          If GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) Then
            cacheItem = cachedItem
            Exit For
          End If
        Else  ' Get the most recent filtered data
          If GeneralHelpers.ExactMatch(cachedItem.JobID, JobID) Then
            cacheItem = cachedItem
            Exit For
          End If
        End If
      Next

      ' If the data is not available in the Cache take it from the database
      If cacheItem.MasterData Is Nothing Then
        ' Cache miss. The Ticks value becomes the ID that CacheExists looks up, and the timeout,
        ' expiry and row limit are read from APSV.DataLayer with the same argument for all three.
        cacheItem.CacheItemID = Date.Now.Ticks
        cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2222)
        cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2222)
        cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(2222)
        Dim conn As Connection = New Connection
        Dim command As SqlClient.SqlCommand
        Dim adap As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
        Dim table As DataTable = New DataTable
        ' Start time handed to Finalise on both the success and the failure paths.
        Dim startTicks As Long = DateTime.Now.Ticks

        ' Add the Parameters to the Parameter Collection
        cacheItem.Parameters = cacheItem.SQLParameters
        Try
          ' The show callback runs only on a cache miss; a hit gets just the hide callback from
          ' the outer Finally.
          APSV.ShowDALHourGlass?.Invoke
          ' Open the Connection to the database
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            ' A failed open becomes an exception, so the general Catch records it through Finalise
            ' instead of letting it escape.
            Throw New Exception(conn.ConnectionError)
          End If

          ' Setup the Command Object
          command = New SqlClient.SqlCommand With {
           .Connection = conn.Conn,
           .CommandType = CommandType.StoredProcedure,
           .CommandTimeout = cacheItem.QueryTimeout,
           .CommandText = cacheItem.ProcName
          }

          ' Add Parameters
          command.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

          ' Setup the Adapter
          adap.SelectCommand = command

          ' Load the table from the database
          table.BeginLoadData()

          adap.Fill(table)

          table.EndLoadData()

          ' Check MaxRows
          If table.Rows.Count > cacheItem.MaxRows Then
            ' Over the limit, the item is flagged and the table is cut to its first MaxRows rows;
            ' a limit of zero or less keeps only the column schema. Example: MaxRows 500 with 620
            ' rows returned keeps rows 1 to 500.
            cacheItem.IsMaxRows = True
            table = If(CInt(cacheItem.MaxRows) <= 0, table.Clone(), table.AsEnumerable.Take(CInt(cacheItem.MaxRows)).CopyToDataTable)
          End If

          ' Populate the cacheItem with the MasterData and the Parameters, as well as add the cacheItem to the CacheItemList
          cacheItem.MasterData = table
          ' Only a table that loaded without error is cached. An exception before this point skips
          ' the Add, so a failed fetch is not reused and the next Get queries again.
          CacheItemList.Add(cacheItem)

          cacheItem.Finalise(webUserName, startTicks)
        Catch ex As SqlClient.SqlException
          ' Finalise the Item
          cacheItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
        Catch ex As Exception
          ' Finalise the Item
          cacheItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing)
        Finally
          ' The connection and adapter are released on every exit from the inner Try.
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
          adap.Dispose()
        End Try
        ' If Success is False after Finalise, the item returns here and the max-rows handler is
        ' skipped.
        If Not cacheItem.Success Then Return cacheItem
      End If

      ' Runs for fresh and cached truncated items alike, since IsMaxRows stays set on the cached
      ' instance.
      If cacheItem.IsMaxRows Then ' Handle Max Rows
        APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
      End If

      Return cacheItem

    Finally  ' Hide the hourglass
      APSV.HideDALHourGlass?.Invoke
    End Try

  End Function

  ''' <summary>
  ''' AdditionalDemoItemID is sent as InputOutput, and its output value becomes ReturnValue. Errors,
  ''' including a DBNull ID, are recorded on the ProcResult rather than thrown.
  ''' </summary>
  Public Function Save(ByVal AdditionalDemoItemID As Integer?, ByVal AdditionalDemoItemName As String, ByVal JobID As Integer?) As Framework.ProcResult
    Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing
    APSV.LastActivityDateTime = Date.Now

    Try  ' Show the hourglass
      parameters.Add(ParameterHelper.CreateParameter("AdditionalDemoItemID", SqlDbType.Int, ParameterDirection.InputOutput, AdditionalDemoItemID))
      parameters.Add(ParameterHelper.CreateParameter("AdditionalDemoItemName", SqlDbType.VarChar, ParameterDirection.Input, AdditionalDemoItemName))
      parameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))


      Dim procResult As Framework.ProcResult = New Framework.ProcResult With {
        .ProcName = "usp_SaveAdditionalDemoItem",
        .RootName = "AdditionalDemoItem",
        .Parameters = parameters,
        .ProcType = Constants.Enums.ProcType.SAVE
      }

      APSV.ShowDALHourGlass?.Invoke
      Dim conn As Connection = New Connection
      Dim command As SqlClient.SqlCommand
      Dim startTicks As Long = DateTime.Now.Ticks
      Try
        ' Open the Connection to the database
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If

        ' Setup the Command Object
        command = New SqlClient.SqlCommand With {
          .Connection = conn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2226),
          .CommandText = procResult.ProcName
        }

        ' Add Parameters
        command.Parameters.AddRange(parameters.ToArray)

        command.ExecuteNonQuery()

        ' A DBNull ID is turned into an exception, so the general Catch records the save as
        ' failed.
        If command.Parameters("@AdditionalDemoItemID").Value Is DBNull.Value Then Throw New Exception("No value was returned for AdditionalDemoItemID")
        procResult.ReturnValue = DirectCast(command.Parameters("@AdditionalDemoItemID").Value, Integer?)

        ' Finalise the Save
        procResult.Finalise(webUserName, startTicks)
      Catch ex As SqlClient.SqlException
        ' Finalise the Item
        procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
      Catch ex As Exception
        ' Finalise the Item
        procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing)
      Finally
        ' Runs whether the save succeeded or failed, and before the connection is closed. It
        ' clears the AdditionalDemoItem cache list reached through APSV.DataLayer.
        CacheExpiry.ExpireSaveRelatedCache()
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try
      ' Returned after the inner Finally, so the caller checks the ProcResult for errors.
      Return procResult

    Finally  ' Hide the hourglass
      APSV.HideDALHourGlass?.Invoke
    End Try

  End Function

  ''' <summary>
  ''' Sends the ID as input only and reads no output. As in Save, failures are recorded on the
  ''' ProcResult and the cache is cleared afterwards.
  ''' </summary>
  Public Function Delete(ByVal AdditionalDemoItemID As Integer?) As Framework.ProcResult
    Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing
    APSV.LastActivityDateTime = Date.Now

    Try  ' Show the hourglass
      parameters.Add(ParameterHelper.CreateParameter("AdditionalDemoItemID", SqlDbType.Int, ParameterDirection.Input, AdditionalDemoItemID))


      Dim procResult As Framework.ProcResult = New Framework.ProcResult With {
        .ProcName = "usp_DeleteAdditionalDemoItem",
        .RootName = "AdditionalDemoItem",
        .Parameters = parameters,
        .ProcType = Constants.Enums.ProcType.DELETE
      }

      APSV.ShowDALHourGlass?.Invoke
      Dim conn As Connection = New Connection
      Dim command As SqlClient.SqlCommand
      Dim startTicks As Long = DateTime.Now.Ticks
      Try
        ' Open the Connection to the database
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If

        ' Setup the Command Object
        command = New SqlClient.SqlCommand With {
          .Connection = conn.Conn,
          .CommandType = CommandType.StoredProcedure,
          .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2218),
          .CommandText = procResult.ProcName
        }

        ' Add Parameters
        command.Parameters.AddRange(parameters.ToArray)

        command.ExecuteNonQuery()

        ' Finalise the Delete
        procResult.Finalise(webUserName, startTicks)
      Catch ex As SqlClient.SqlException
        ' Finalise the Item
        procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex)
      Catch ex As Exception
        ' Finalise the Item
        procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing)
      Finally
        ' Clears the cache even when the delete failed.
        CacheExpiry.ExpireDeleteRelatedCache()
        If conn IsNot Nothing Then conn.CloseConn()
        conn.Dispose()
      End Try
      Return procResult

    Finally  ' Hide the hourglass
      APSV.HideDALHourGlass?.Invoke
    End Try

  End Function
End Class

End Namespace
