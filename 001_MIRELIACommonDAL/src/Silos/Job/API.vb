' Reads and saves job records through stored procedures, keeping read results in an in-memory
' cache. Get drops expired entries, reuses a live entry with the same JobID, and only on a miss
' fills a DataTable, trims it to MaxRows and caches the new item. Save sends every job field to
' the save procedure, reads the JobID output into a ProcResult, then clears related caches through
' CacheExpiry. Database errors are recorded through Finalise on the returned object instead of
' being thrown.
Imports System.Data.SqlClient
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Job

  Public Class API

    ''' <summary>
    ''' Server, database and login used to open the connection in both Get and Save.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Store of cached read results; Get takes, re-adds and appends items here. BlockingCollection
    ''' defaults to a ConcurrentQueue, so TryTake removes the oldest item and Add appends at the
    ''' end.
    ''' </summary>
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Job"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one cached item carries this ID; zero or several matches both
        ' give False. IDs are the tick counts Get assigns when it loads an item.
        Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Nothing is a valid key too: it is matched against cached items and passed on as the
    ''' parameter value. The caller must check Success on the result, because failures come back
    ''' inside the item.
    ''' </summary>
    Public Function [Get](Optional JobID As Integer? = Nothing) As CacheItem

      'Create a new instance of cacheItem
      Dim cacheItem As New CacheItem(JobID)
      cacheItem.ProcName = "usp_GetJob"
      cacheItem.RootName = "Job"
      cacheItem.RootDisplayName = "Job"

      'All Database API functions are enclosed in a try / finally block with APSV.HideDALHourGlass
      'called in the finally block.

      Dim webUserName As String = Nothing

      'It is essential to reset the time of last activity before a database call.
      'This prevents the app shutting down if the end-user is busy doing other things in the app.
      APSV.LastActivityDateTime = System.DateTime.Now
      Try

        'Remove all expired items from the cache list
        For i As Integer = 1 To CacheItemList.Count
          Dim item As CacheItem = Nothing
          If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > System.DateTime.Now Then CacheItemList.Add(item)
        Next

        'Now find if the ProcName with the same parameters has not expired.
        For Each item As CacheItem In (From item_loopVariable As CacheItem In CacheItemList Order By item_loopVariable.ExpiryDateTime Descending)
          ' Both branches choose the first item whose JobID matches by GeneralHelpers.ExactMatch;
          ' a truncated (IsMaxRows) result is reused the same way as a complete one.
          If item.IsMaxRows Then
            If (GeneralHelpers.ExactMatch(item.JobID, JobID)) Then
              cacheItem = item
              Exit For
            End If
          Else
            If Not GeneralHelpers.ExactMatch(item.JobID, JobID) Then
              Continue For
            End If

            cacheItem = item
            Exit For

          End If
        Next

        ' This method adds items to the list only after MasterData is set, so Nothing here means
        ' no cached match replaced the new item.
        If cacheItem.MasterData Is Nothing Then
          'If code reaches here then the item is not found in the cache and database needs to be called.

          cacheItem.CacheItemID = System.DateTime.Now.Ticks
          ' Timeout, expiry and row limit are all looked up with the same key, 2147.
          cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2147)
          cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2147)
          cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(2147)

          Dim connection As New Connection
          Dim sqlCommand As SqlCommand
          Dim sqlDataAdapter As New SqlDataAdapter
          Dim dataTable As New DataTable

          Dim startDateTime As Long = System.DateTime.Now.Ticks

          cacheItem.Parameters = cacheItem.SQLParameters

          Try

            APSV.ShowDALHourGlass?.Invoke

            If Not connection.OpenConn(
                     _appDbCredentials.Server,
                     _appDbCredentials.Database,
                     _appDbCredentials.UserName,
                     _appDbCredentials.Password) Then
              Throw New Exception(connection.ConnectionError)
            End If

            sqlCommand = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
            sqlCommand.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
            sqlDataAdapter.SelectCommand = sqlCommand
            ' BeginLoadData suspends notifications, index maintenance and constraint checks while
            ' Fill loads rows; EndLoadData restores them.
            dataTable.BeginLoadData()
            sqlDataAdapter.Fill(dataTable)
            dataTable.EndLoadData()

            ' For example, with MaxRows 100 and 250 rows returned, the first 100 are kept and
            ' IsMaxRows is set. If MaxRows is 0 or less, an empty table with the same columns is
            ' kept.
            If dataTable.Rows.Count > cacheItem.MaxRows Then
              'In this case dataTable has more rows than needed.
              cacheItem.IsMaxRows = True
              ' Clone copies only the columns; it is used for a limit of zero or less because
              ' CopyToDataTable throws on an empty sequence, which Take(0) would give.
              dataTable = If(cacheItem.MaxRows <= 0, dataTable.Clone(), dataTable.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable())
            End If

            cacheItem.MasterData = dataTable

            'Add cacheItem to cacheItemList
            CacheItemList.Add(cacheItem)

            cacheItem.Finalise(
                    webUserName,
                    startDateTime)

          Catch sqlEX As SqlException
            cacheItem.Finalise(
                    webUserName,
                    startDateTime,
                    Nothing,
                    Nothing,
                    sqlEX)
          Catch ex As Exception
            cacheItem.Finalise(
                    webUserName,
                    startDateTime,
                    Nothing,
                    ex,
                    Nothing)
          Finally

            If Not connection Is Nothing Then
              connection.CloseConn()
            End If

            connection.Dispose()
            sqlDataAdapter.Dispose()

          End Try

          ' Success is read after Finalise; a failed load returns at once and skips the max-rows
          ' handler.
          If Not cacheItem.Success Then
            Return cacheItem
          End If

        End If

        ' Runs for cache hits as well, so the handler fires every time a truncated result is
        ' served.
        If cacheItem.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If

        Return cacheItem

      Finally
        ' Runs on every exit, including the early return and cache hits, where ShowDALHourGlass
        ' was never called.
        APSV.HideDALHourGlass?.Invoke
      End Try

    End Function

    ''' <summary>
    ''' Returns a ProcResult whose ReturnValue is the JobID the procedure hands back. Exceptions
    ''' raised while building parameters escape to the caller; those from the database call are
    ''' recorded in the result.
    ''' </summary>
    Public Function Save(
    ClientOrderNumber As String,
    COANo As String,
    GeneralComments As String,
    IsRepair As Boolean,
    IsSoftwareUpgrade As Boolean,
    IsWarranty As Boolean,
    JobDate As Date?,
    JobID As Integer?,
    Ladder As String,
    MachineID As Integer?,
    MainASoftware As String,
    MainBSoftware As String,
    NCControlUnit As String,
    NCModel As String,
    NCSerialNo As String,
    Notes As String,
    OEMNo As String,
    ClientID As Integer?,
    JobTypeID As Integer?,
    IsJobClosed As Boolean,
    JobClosedByUID As Integer?,
    JobClosedDate As Date?
    ) As ProcResult

      Dim procResult As ProcResult

      'This section creates the list of parameters passed to the stored procedure
      Dim parameters As New List(Of SqlParameter)

      'When the method is a SAVE method then cacheKey is set to nothing
      Dim cacheKey As String = Nothing

      APSV.LastActivityDateTime = System.DateTime.Now
      Try

        parameters.Add(ParameterHelper.CreateParameter("ClientOrderNumber", SqlDbType.VarChar, ParameterDirection.Input, ClientOrderNumber))
        parameters.Add(ParameterHelper.CreateParameter("COANo", SqlDbType.VarChar, ParameterDirection.Input, COANo))
        parameters.Add(ParameterHelper.CreateParameter("GeneralComments", SqlDbType.VarChar, ParameterDirection.Input, GeneralComments))
        parameters.Add(ParameterHelper.CreateParameter("IsRepair", SqlDbType.Bit, ParameterDirection.Input, IsRepair))
        parameters.Add(ParameterHelper.CreateParameter("IsSoftwareUpgrade", SqlDbType.Bit, ParameterDirection.Input, IsSoftwareUpgrade))
        parameters.Add(ParameterHelper.CreateParameter("IsWarranty", SqlDbType.Bit, ParameterDirection.Input, IsWarranty))
        parameters.Add(ParameterHelper.CreateParameter("JobDate", SqlDbType.Date, ParameterDirection.Input, JobDate))
        ' JobID is the only InputOutput parameter; the value the procedure leaves in it is read
        ' back after ExecuteNonQuery.
        parameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.InputOutput, JobID))
        parameters.Add(ParameterHelper.CreateParameter("Ladder", SqlDbType.VarChar, ParameterDirection.Input, Ladder))
        parameters.Add(ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
        parameters.Add(ParameterHelper.CreateParameter("MainASoftware", SqlDbType.VarChar, ParameterDirection.Input, MainASoftware))
        parameters.Add(ParameterHelper.CreateParameter("MainBSoftware", SqlDbType.VarChar, ParameterDirection.Input, MainBSoftware))
        parameters.Add(ParameterHelper.CreateParameter("NCControlUnit", SqlDbType.VarChar, ParameterDirection.Input, NCControlUnit))
        parameters.Add(ParameterHelper.CreateParameter("NCModel", SqlDbType.VarChar, ParameterDirection.Input, NCModel))
        parameters.Add(ParameterHelper.CreateParameter("NCSerialNo", SqlDbType.VarChar, ParameterDirection.Input, NCSerialNo))
        parameters.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
        parameters.Add(ParameterHelper.CreateParameter("OEMNo", SqlDbType.VarChar, ParameterDirection.Input, OEMNo))
        parameters.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        parameters.Add(ParameterHelper.CreateParameter("JobTypeID", SqlDbType.Int, ParameterDirection.Input, JobTypeID))
        parameters.Add(ParameterHelper.CreateParameter("IsJobClosed", SqlDbType.Bit, ParameterDirection.Input, IsJobClosed))
        parameters.Add(ParameterHelper.CreateParameter("JobClosedByUID", SqlDbType.Int, ParameterDirection.Input, JobClosedByUID))
        parameters.Add(ParameterHelper.CreateParameter("JobClosedDate", SqlDbType.Date, ParameterDirection.Input, JobClosedDate))
        procResult = New ProcResult With {.ProcName = "usp_SaveJob", .RootName = "Job", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}

        'Run database call
        APSV.ShowDALHourGlass?.Invoke

        Dim connection As New Connection
        Dim sqlCommand As SqlCommand
        Dim startDateTime As Long = System.DateTime.Now.Ticks

        Try

          'Open the database connection
          If Not connection.OpenConn(
                   _appDbCredentials.Server,
                   _appDbCredentials.Database,
                   _appDbCredentials.UserName,
                   _appDbCredentials.Password) Then
            Throw New Exception(connection.ConnectionError)
          End If

          ' The timeout here uses key 2149, not the 2147 used by Get.
          sqlCommand = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure,
            .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2149), .CommandText = procResult.ProcName}
          sqlCommand.Parameters.AddRange(parameters.ToArray)
          sqlCommand.ExecuteNonQuery()

          'Read back the parameters from the database in output fields
          If sqlCommand.Parameters("@JobID").Value Is DBNull.Value Then
            ' A DBNull JobID is turned into an exception so the catch below records it as a
            ' failure; the lookup by "@JobID" relies on the name CreateParameter gave the
            ' parameter.
            Throw New Exception("No value was returned for JobID")
          Else
            procResult.ReturnValue = sqlCommand.Parameters("@JobID").Value
          End If

          procResult.Finalise(cacheKey, startDateTime)

        Catch sqlEX As SqlException
          procResult.Finalise(cacheKey, startDateTime, , , sqlEX)
        Catch ex As Exception
          procResult.Finalise(cacheKey, startDateTime, , ex)
        Finally

          ' Runs whether or not the save succeeded, so the Job caches and the related caches are
          ' cleared even after a failed save.
          CacheExpiry.ExpireSaveRelatedCache()

          If Not connection Is Nothing Then
            connection.CloseConn()
          End If

          connection.Dispose()

        End Try

        Return procResult

      Finally
        APSV.HideDALHourGlass?.Invoke
      End Try

    End Function

  End Class

End Namespace
