' Reads, saves and deletes a DBWebCacheExpiry record through stored procedures and keeps read
' results in memory. API holds the credentials and a thread-safe list of CacheItem entries. Get
' prunes expired entries, then returns the entry with the latest expiry, or queries the database
' and caches the new result. Save and Delete run their procedures directly and then call the
' matching CacheExpiry hook. Every database call opens its own Connection, runs between the show
' and hide hourglass callbacks, and reports its outcome through Finalise.
Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBWebCacheExpiry



  ''' <summary>
  ''' DBWebCacheExpiry API
  ''' </summary>
  Public Class API

    ''' <summary>
    ''' Set once in the constructor and passed to every OpenConn call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

    ''' <summary>
    ''' BlockingCollection lets the TryTake and Add calls in Get run without explicit locks.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String

    ''' <summary>
    ''' Default property, so api(id) can be used; it is True only when exactly one entry has that
    ''' ID, so duplicates give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
      End Get
    End Property

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
      Me.CacheName = "DBWebCacheExpiry"
      _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Returns either a cached entry or a freshly queried one. If the query fails, the item comes
    ''' back with Success False and is never added to the cache.
    ''' </summary>
    Public Function [Get]() As CacheItem
      Dim cacheItem As New CacheItem

      With cacheItem
        .ProcName = "usp_System_GetDBWebCacheExpiry"
        .RootName = "DBWebCacheExpiry"
        .RootDisplayName = "DBWebCacheExpiry"
      End With
      APSV.LastActivityDateTime = DateTime.Now

      Try
        'remove expired cache items
        For i As Integer = 1 To CacheItemList.Count
          Dim takenItem As CacheItem = Nothing
          If CacheItemList.TryTake(takenItem) AndAlso takenItem.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(takenItem)
        Next

        'get latest cache
        For Each latestItem As CacheItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
          cacheItem = latestItem
          Exit For
        Next

        'if cache not found then generate new data
        If cacheItem.MasterData Is Nothing Then
          ' The creation time in ticks becomes the ID that CacheExists looks up.
          cacheItem.CacheItemID = DateTime.Now.Ticks
          ' The same key, 18627, selects the timeout, expiry and row-limit settings.
          cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(18627)
          cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(18627)
          cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(18627)

          Dim connection = New Connection()
          Dim cmd As SqlCommand
          Dim da = New SqlDataAdapter()
          Dim dt As New DataTable
          'get start time for latency calc
          Dim startDateTicks As Long = DateTime.Now.Ticks

          cacheItem.Parameters = cacheItem.SQLParameters

          Try
            'show the hourglass if necessary
            APSV.ShowDALHourGlass?.Invoke()
            ' A connection failure becomes an exception, so it is recorded by the Finalise calls
            ' below rather than escaping.
            If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
              Throw New System.Exception(connection.ConnectionError)
            End If
            cmd = New SqlCommand
            cmd.Connection = connection.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = cacheItem.QueryTimeout
            cmd.CommandText = cacheItem.ProcName
            cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray) 'pass parameters into query

            da.SelectCommand = cmd
            ' BeginLoadData and EndLoadData suspend notifications and constraint checks while Fill
            ' loads the rows.
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()


            Dim rowCount = dt.Rows.Count
            ' MaxRows is nullable; when it is Nothing the comparison is not True, so there is no
            ' limit. With 120 rows and MaxRows 100, IsMaxRows is set and the first 100 rows are
            ' kept; with MaxRows 0, an empty clone with the same columns is kept.
            If rowCount > cacheItem.MaxRows Then
              cacheItem.IsMaxRows = True
              dt = If(cacheItem.MaxRows.Value <= 0, dt.Clone(), dt.AsEnumerable().Take(cacheItem.MaxRows.Value).CopyToDataTable())
            End If
            cacheItem.MasterData = dt

            ' Only reached when the query succeeds, so failed results are never cached.
            CacheItemList.Add(cacheItem)
            cacheItem.Finalise(Nothing, startDateTicks, Nothing, Nothing, Nothing, False)
          Catch ex1 As SqlException
            cacheItem.Finalise(Nothing, startDateTicks, Nothing, Nothing, ex1, False)
          Catch ex1 As Exception
            cacheItem.Finalise(Nothing, startDateTicks, Nothing, ex1, Nothing, False)
          Finally
            ' Closes and disposes the connection and adapter on success and on failure alike.
            If connection IsNot Nothing Then

              connection.CloseConn()
            End If
            connection.Dispose()
            da.Dispose()
          End Try

          ' A failed query returns here and skips the max-rows handler.
          If Not cacheItem.Success Then
            Return cacheItem
          End If

        End If
        ' Runs for both cached and freshly queried items that were truncated.
        If cacheItem.IsMaxRows Then
          APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
        End If
        Return cacheItem
      Finally
        'hide the hourglass
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' ProcID is sent as InputOutput, and the procedure must write it back. A DBNull result raises
    ''' an error, which is recorded in Results rather than thrown.
    ''' </summary>
    Public Function Save(ProcID? As Integer) As ProcResult

      Dim SQLParams As New List(Of SqlParameter)
      Dim Results As ProcResult

      'prepare return result
      APSV.LastActivityDateTime = DateTime.Now
      Try
        'translate list of parameter name value pairs into sql parameters
        SQLParams.Add(ParameterHelper.CreateParameter("ProcID", SqlDbType.Int, ParameterDirection.InputOutput, ProcID))
        Results = New ProcResult With {.ProcName = "usp_System_SaveDBWebCacheExpiry", .RootName = "DBWebCacheExpiry", .Parameters = SQLParams, .ProcType = Constants.Enums.ProcType.SAVE}

        'show the hourglass if necessary
        APSV.ShowDALHourGlass?.Invoke()
        Dim connection = New Connection()
        Dim cmd As SqlCommand
        'get start time for latency calc
        Dim startDateTicks As Long = DateTime.Now.Ticks

        Try
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New System.Exception(connection.ConnectionError)
          End If

          cmd = New SqlCommand
          cmd.Connection = connection.Conn
          cmd.CommandType = CommandType.StoredProcedure
          ' Key 18628 selects the timeout for the save procedure.
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(18628)
          cmd.CommandText = Results.ProcName
          cmd.Parameters.AddRange(SQLParams.ToArray) 'pass parameters into query

          cmd.ExecuteNonQuery()
          ' Looked up by the name "@ProcID", so this name must match the parameter created above.
          If cmd.Parameters("@ProcID").Value Is DBNull.Value Then
            Throw New System.Exception("No value was returned for ProcID")
          End If
          Results.ReturnValue = DirectCast(cmd.Parameters("@ProcID").Value, Integer?)

          Results.Finalise(Nothing, startDateTicks, Nothing, Nothing, Nothing, False)

        Catch ex1 As SqlException
          Results.Finalise(Nothing, startDateTicks, Nothing, Nothing, ex1, False)
        Catch ex1 As Exception
          Results.Finalise(Nothing, startDateTicks, Nothing, ex1, Nothing, False)
        Finally
          'remove related item from cache
          CacheExpiry.ExpireSaveRelatedCache()
          If connection IsNot Nothing Then

            connection.CloseConn()
          End If
          connection.Dispose()
        End Try

        Return Results

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    ''' <summary>
    ''' Sends no parameters; its timeout comes from key 18626.
    ''' </summary>
    Public Function Delete() As ProcResult

      Dim SQLParams As New List(Of SqlParameter)
      Dim Results As ProcResult

      'prepare return result
      APSV.LastActivityDateTime = DateTime.Now
      Try
        Results = New ProcResult With {.ProcName = "usp_System_DeleteDBWebCacheExpiry", .RootName = "DBWebCacheExpiry", .Parameters = SQLParams, .ProcType = Constants.Enums.ProcType.DELETE}

        'show the hourglass if necessary
        APSV.ShowDALHourGlass?.Invoke()
        Dim connection = New Connection()
        Dim cmd As SqlCommand
        'get start time for latency calc
        Dim startDateTicks As Long = DateTime.Now.Ticks

        Try
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New System.Exception(connection.ConnectionError)
          End If

          cmd = New SqlCommand
          cmd.Connection = connection.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(18626)
          cmd.CommandText = Results.ProcName
          cmd.Parameters.AddRange(SQLParams.ToArray) 'pass parameters into query

          cmd.ExecuteNonQuery()

          Results.Finalise(Nothing, startDateTicks, Nothing, Nothing, Nothing, False)

        Catch ex1 As SqlException
          Results.Finalise(Nothing, startDateTicks, Nothing, Nothing, ex1, False)
        Catch ex1 As Exception
          Results.Finalise(Nothing, startDateTicks, Nothing, ex1, Nothing, False)
        Finally
          'remove related item from cache
          CacheExpiry.ExpireDeleteRelatedCache()
          If connection IsNot Nothing Then

            connection.CloseConn()
          End If
          connection.Dispose()
        End Try

        Return Results

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

  End Class

  ''' <summary>
  ''' Holds hooks called after Save and Delete; each one's comment names the procedure it answers
  ''' for.
  ''' </summary>
  Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
      'Related stored procedures are:
      'usp_System_SaveDBWebCacheExpiry

    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
      'Related stored procedures are:
      'usp_System_DeleteDBWebCacheExpiry

    End Sub

  End Class

  Public Class CacheItem
    Inherits Framework.CacheItem

    ''' <summary>
    ''' Builds a new empty list on each call, so the get procedure is called with no parameters.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
      Get
        Dim result As New List(Of SqlParameter)

        Return result
      End Get
    End Property

    ''' <summary>
    ''' Returns a separate copy of SQLParameters, so changes to the result do not reach
    ''' SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
      Get
        Dim result As New List(Of SqlParameter)
        result.AddRange(SQLParameters)
        Return result
      End Get
    End Property

  End Class

End Namespace
