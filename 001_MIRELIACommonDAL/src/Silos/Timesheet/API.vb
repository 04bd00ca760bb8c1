' Gives the Timesheet silo read, save and delete access to the database through stored procedures,
' with an in-memory cache in front of reads. Get first drops expired cache items, then reuses the
' newest item whose keys cover the request. Only when nothing matches does it open a connection,
' fill a table, cap it at the configured row limit and add it to CacheItemList. Save and Delete
' always run their procedure directly and then, whether it succeeded or failed, clear this cache
' and related ones through CacheExpiry. Each method records timing and errors through Finalise and
' wraps its work in the shared hourglass callbacks.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Timesheet
Public Class API
  ''' <summary>
  ''' Supplies the server, database and login for every connection this class opens.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Shared by all callers. Get prunes and searches it, Get adds to it only after a successful
  ''' load, and CacheExpiry empties it after writes.
  ''' </summary>
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Silos.Timesheet.CacheItem)
  Friend Property CacheName As String = "Timesheet"

  Default ReadOnly Property CacheExists(id As Int64) As Boolean
    Get
      ' Exactly one match is required, so an ID held by two items reports False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Function [Get](Optional EngineerUID As Int32? = Nothing, Optional JobID As Int32? = Nothing, Optional TimesheetID As Int32? = Nothing) As Silos.Timesheet.CacheItem
    ' If no cached item matches, this new item stays in place, and the MasterData check below
    ' decides whether to load.
    Dim sCacheItem = New Silos.Timesheet.CacheItem(EngineerUID, JobID, TimesheetID)
    sCacheItem.ProcName = "usp_GetTimesheet"
    sCacheItem.RootName = "Timesheet"
    sCacheItem.RootDisplayName = "Timesheet"
    Dim webUserName As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try

      ' Count is read once, so each item present at the start is taken once and put back only if
      ' its expiry lies in the future. Expired items are simply not re-added.
      For i As Integer = 1 To CacheItemList.Count ' out of date data
        Dim singleCacheItem As Silos.Timesheet.CacheItem = Nothing
        If CacheItemList.TryTake(singleCacheItem) AndAlso singleCacheItem.ExpiryDateTime > Date.Now Then CacheItemList.Add(singleCacheItem)
      Next
      ' A truncated (IsMaxRows) item matches only if all three keys pass ExactMatch. A full item
      ' matches when every key it was loaded with passes ExactMatch, and a key it lacks matches
      ' anything. For example, a full item loaded with EngineerUID 5 and no JobID serves a request
      ' for EngineerUID 5 with JobID 12, but not one for EngineerUID 7.
      Dim cacheItem = CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime).FirstOrDefault(Function(item) If(item.IsMaxRows, (GeneralHelpers.ExactMatch(item.EngineerUID, EngineerUID) AndAlso GeneralHelpers.ExactMatch(item.JobID, JobID) AndAlso GeneralHelpers.ExactMatch(item.TimesheetID, TimesheetID)), If(item.EngineerUID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.EngineerUID, EngineerUID), False, If(item.JobID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.JobID, JobID), False, If(item.TimesheetID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.TimesheetID, TimesheetID), False, True)))))
      If cacheItem IsNot Nothing Then
        sCacheItem = cacheItem
      End If

      ' Get the data if not maxRows (We will not get it from the DB as we already have all Data)
      If sCacheItem.MasterData Is Nothing Then
        ' Reached only when the chosen item has no data. The current tick count becomes the ID
        ' that CacheExists looks up.
        sCacheItem.CacheItemID = Date.Now.Ticks
        ' All three settings use the same key, 2289. Save and Delete read only a timeout, with
        ' their own keys.
        sCacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2289)
        sCacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2289)
        sCacheItem.MaxRows = APSV.DataLayer.GetMaxRows(2289)
        Dim cSql = New Connection
        Dim sqlComm As SqlClient.SqlCommand
        Dim sqlAdaptor = New SqlClient.SqlDataAdapter
        Dim sTable = New DataTable
        Dim beginTime As Int64 = Date.Now.Ticks
        sCacheItem.Parameters = sCacheItem.SQLParameters
        Try
          APSV.ShowDALHourGlass?.Invoke()
          ' A failed open becomes an exception carrying the connection error, so the general Catch
          ' below records it.
          If Not cSql.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cSql.ConnectionError)
          End If
          sqlComm = New SqlClient.SqlCommand
          sqlComm.Connection = cSql.Conn
          sqlComm.CommandType = System.Data.CommandType.StoredProcedure
          sqlComm.CommandTimeout = sCacheItem.QueryTimeout
          sqlComm.CommandText = sCacheItem.ProcName

          sqlComm.Parameters.AddRange(sCacheItem.SQLParameters.ToArray)
          sqlAdaptor.SelectCommand = sqlComm
          sTable.BeginLoadData()
          sqlAdaptor.Fill(sTable)
          sTable.EndLoadData()

          Dim dataLen = sTable.Rows.Count
          ' If MaxRows is Nothing, the comparison is not True and nothing is cut. With MaxRows 500
          ' and 620 rows, the first 500 are kept and the item is flagged. A limit of 0 or less
          ' yields an empty clone with the same columns, because CopyToDataTable throws on an
          ' empty sequence.
          If dataLen > sCacheItem.MaxRows Then
            sCacheItem.IsMaxRows = True
            sTable = If(sCacheItem.MaxRows.Value <= 0, sTable.Clone(), sTable.AsEnumerable.Take(sCacheItem.MaxRows.Value).CopyToDataTable)
          End If

          sCacheItem.MasterData = sTable
          ' Any exception above skips this Add, so failed loads never enter the cache.
          CacheItemList.Add(sCacheItem)

          sCacheItem.Finalise(webUserName, beginTime, Nothing, Nothing, Nothing, False)
        Catch sqlEx As SqlClient.SqlException
          ' SqlException is caught before Exception because it is the more specific type, and
          ' Finalise takes it in a separate argument position.
          sCacheItem.Finalise(webUserName, beginTime, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          sCacheItem.Finalise(webUserName, beginTime, Nothing, ex, Nothing, False)
        Finally
          If cSql IsNot Nothing Then
            cSql.CloseConn()
          End If
          cSql.Dispose()
          sqlAdaptor.Dispose()

        End Try

        ' A failed load is returned as it is, without the max-rows callback or ApplyLinq.
        If Not sCacheItem.Success Then
          Return sCacheItem
        End If
      End If

      ' Fires for cached truncated items as well as fresh ones, because IsMaxRows stays with the
      ' cached item.
      If sCacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(sCacheItem)
      ' The match above accepts items loaded with fewer keys, so the requested keys are handed to
      ' ApplyLinq on whichever item was chosen.
      Return sCacheItem.ApplyLinq(EngineerUID, JobID, TimesheetID)
    Finally
      ' Runs on every exit, including cache hits and early returns, even when ShowDALHourGlass was
      ' never invoked.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

  Public Function Save(EngineerUID As Int32?, JobID As Int32?, TimeIn As Date?, TimeOut As Date?, TimesheetDate As Date?, TimesheetID As Int32?, TravelHours As Decimal?, WorkHours As Decimal?) As ProcResult
    Dim sqlParameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try
      sqlParameters.Add(ParameterHelper.CreateParameter("EngineerUID", SqlDbType.Int, ParameterDirection.Input, EngineerUID))
      sqlParameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
      sqlParameters.Add(ParameterHelper.CreateParameter("TimeIn", SqlDbType.DateTime, ParameterDirection.Input, TimeIn))
      sqlParameters.Add(ParameterHelper.CreateParameter("TimeOut", SqlDbType.DateTime, ParameterDirection.Input, TimeOut))
      sqlParameters.Add(ParameterHelper.CreateParameter("TimesheetDate", SqlDbType.Date, ParameterDirection.Input, TimesheetDate))
      ' This is the only InputOutput parameter. The procedure writes the timesheet ID back into
      ' it, and that value becomes ReturnValue.
      sqlParameters.Add(ParameterHelper.CreateParameter("TimesheetID", SqlDbType.Int, ParameterDirection.InputOutput, TimesheetID))
      sqlParameters.Add(ParameterHelper.CreateParameter("TravelHours", SqlDbType.Decimal, ParameterDirection.Input, TravelHours))
      sqlParameters.Add(ParameterHelper.CreateParameter("WorkHours", SqlDbType.Decimal, ParameterDirection.Input, WorkHours))

      Dim procName = "usp_SaveTimesheet"
      Dim rootName = "Timesheet"

      Dim retVal = New ProcResult With {.ProcName = procName, .RootName = rootName, .Parameters = sqlParameters, .ProcType = Constants.Enums.ProcType.SAVE}
      APSV.ShowDALHourGlass?.Invoke()
      Dim cSql = New Connection
      Dim beginTime As Int64 = Date.Now.Ticks
      Try

        If Not cSql.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(cSql.ConnectionError)
        End If
        Dim sqlComm = New SqlClient.SqlCommand
        sqlComm.Connection = cSql.Conn
        sqlComm.CommandType = System.Data.CommandType.StoredProcedure
        sqlComm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2290)
        sqlComm.CommandText = retVal.ProcName

        sqlComm.Parameters.AddRange(sqlParameters.ToArray)
        sqlComm.ExecuteNonQuery()
        ' A DBNull output counts as failure. The thrown exception lands in the general Catch and
        ' is recorded through Finalise.
        If sqlComm.Parameters("@TimesheetID").Value Is DBNull.Value Then
          Throw New Exception("No value was returned for TimesheetID")
        Else
          retVal.ReturnValue = sqlComm.Parameters("@TimesheetID").Value
        End If

        retVal.Finalise(webUserName, beginTime, Nothing, Nothing, Nothing, False)
      Catch sqlEx As SqlClient.SqlException
        retVal.Finalise(webUserName, beginTime, Nothing, Nothing, sqlEx, False)
      Catch ex As Exception
        retVal.Finalise(webUserName, beginTime, Nothing, ex, Nothing, False)
      Finally
        ' Placed in Finally, so related caches are cleared even when the save threw.
        Timesheet.CacheExpiry.ExpireSaveRelatedCache()
        If cSql IsNot Nothing Then
          cSql.CloseConn()
        End If
        cSql.Dispose()
      End Try

      ' Errors are caught above and passed to Finalise, so this line is reached after both success
      ' and failure.
      Return retVal
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Public Function Delete(TimesheetID As Int32?) As ProcResult
    Dim sqlParameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing
    APSV.LastActivityDateTime = Date.Now
    Try
      ' Input only. Unlike Save, nothing is read back after the procedure runs.
      sqlParameters.Add(ParameterHelper.CreateParameter("TimesheetID", SqlDbType.Int, ParameterDirection.Input, TimesheetID))

      Dim procName = "usp_DeleteTimesheet"
      Dim rootName = "Timesheet"

      Dim retVal = New ProcResult With {.ProcName = procName, .RootName = rootName, .Parameters = sqlParameters, .ProcType = Constants.Enums.ProcType.DELETE}
      APSV.ShowDALHourGlass?.Invoke()
      Dim cSql = New Connection
      Dim beginTime As Int64 = Date.Now.Ticks
      Try

        If Not cSql.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(cSql.ConnectionError)
        End If
        Dim sqlComm = New SqlClient.SqlCommand
        sqlComm.Connection = cSql.Conn
        sqlComm.CommandType = System.Data.CommandType.StoredProcedure
        sqlComm.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2288)
        sqlComm.CommandText = retVal.ProcName

        sqlComm.Parameters.AddRange(sqlParameters.ToArray)
        sqlComm.ExecuteNonQuery()

        retVal.Finalise(webUserName, beginTime, Nothing, Nothing, Nothing, False)
      Catch sqlEx As SqlClient.SqlException
        retVal.Finalise(webUserName, beginTime, Nothing, Nothing, sqlEx, False)
      Catch ex As Exception
        retVal.Finalise(webUserName, beginTime, Nothing, ex, Nothing, False)
      Finally
        ' Placed in Finally, so related caches are cleared even when the delete threw.
        Timesheet.CacheExpiry.ExpireDeleteRelatedCache()
        If cSql IsNot Nothing Then
          cSql.CloseConn()
        End If
        cSql.Dispose()
      End Try

      Return retVal
    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class
End Namespace
