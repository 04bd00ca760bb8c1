' Reads, saves and deletes machine range records through stored procedures, and keeps a
' per-instance cache of read results. Get first drops expired cache items and then reuses the
' freshest cached result whose filters cover the request. Only when nothing matches does it call
' the database, trim the rows to the configured maximum and cache them; ApplyLinq then narrows
' whichever result it has to the requested filters. Save and Delete always run their procedure
' directly and clear related caches afterwards, whether the call succeeded or not. Every public
' call stamps APSV.LastActivityDateTime, wraps its work in the shared show and hide hourglass
' callbacks, and records database failures through Finalise instead of throwing them.
Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers


Namespace Silos.MachineRange


Public Class API


#Region " Properties "


  ''' <summary>
  ''' Connection details passed to every OpenConn call, set once in the constructor.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials


  ''' <summary>
  ''' Holds this instance's Get results; Get's expiry purge takes items out and re-adds them through
  ''' this collection's TryTake and Add.
  ''' </summary>
  Friend Property CacheItemList() As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
  Friend Property CacheName() As String = "MachineRange"


  ''' <summary>
  ''' True only when exactly one cached item has this ID; no match, or two items sharing the ID,
  ''' give False.
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property


#End Region


#Region " Constructor "


  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub


#End Region


#Region " Retrieval Procs "

  Public Function [Get](Optional ByVal IsActive As Boolean = False, Optional ByVal MachineRangeID As Integer? = Nothing) As CacheItem

    ' Starts as a new item carrying the request filters and is replaced if a cached item matches;
    ' if its MasterData is still Nothing afterwards, a database call is needed.
    Dim resultItem As New CacheItem(IsActive, MachineRangeID)

    resultItem.ProcName = "usp_GetMachineRange"
    resultItem.RootName = "MachineRange"
    resultItem.RootDisplayName = "MachineRange"


#Region " Prepare Error Handling "

    Dim webUserName As String = Nothing

#End Region


#Region " Update Last Activity Date Time "

    APSV.LastActivityDateTime = DateTime.Now

#End Region


    Try


      ' Purge all Cache Items that come to pass the AbsoluteSlidingExpiry.
      For i As Integer = 1 To CacheItemList.Count
        Dim it As CacheItem = Nothing
        ' Taking from the front and adding to the back visits each of the Count items once. Only
        ' items whose ExpiryDateTime is still in the future are put back, so expired ones drop
        ' out.
        If CacheItemList.TryTake(it) AndAlso it.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(it)
      Next


#Region " Attempt to Find and Return a Cached Result "

      ' Find a Cache Item whose criteria match that of the Request.
      Dim cachedItem As CacheItem

      ' Newest expiry first, so the most recently cached result wins when several could serve the
      ' request.
      For Each cachedItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)


        ' A truncated result holds only the first MaxRows rows, so it is reused only when both
        ' filters match exactly; narrowing it further could miss rows that were cut off.
        If cachedItem.IsMaxRows Then
          If (GeneralHelpers.ExactMatch(cachedItem.IsActive, IsActive)) AndAlso (GeneralHelpers.ExactMatch(cachedItem.MachineRangeID, MachineRangeID)) Then
            resultItem = cachedItem
            Exit For
          End If
        Else

          ' A cached item with IsActive False or MachineRangeID empty holds the unfiltered set and
          ' can serve any request on that filter. For example, a cached (False, Nothing) serves a
          ' request for (True, 5), which ApplyLinq later narrows, while a cached (True, Nothing)
          ' is skipped for a request with IsActive False.
          If cachedItem.IsActive AndAlso IsActive <> cachedItem.IsActive Then
            Continue For
          End If

          If cachedItem.MachineRangeID.HasValue AndAlso Not GeneralHelpers.ExactMatch(cachedItem.MachineRangeID, MachineRangeID) Then
            Continue For
          End If

          resultItem = cachedItem

          Exit For

        End If

      Next


#End Region


#Region " Return Cache Expiry Logic "

      ' If the criteria of the Request has not been matched with a Cache Item, perform a database call and return the result.
      If resultItem.MasterData Is Nothing Then
        ' The current tick count becomes the ID that CacheExists looks up.
        resultItem.CacheItemID = DateTime.Now.Ticks
        ' Timeout, cache lifetime and row limit are all read with the same argument, 2179.
        resultItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2179)
        resultItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2179)
        resultItem.MaxRows = APSV.DataLayer.GetMaxRows(2179)

        Dim db As New Connection()
        Dim cmd As SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter()
        Dim dt As New DataTable()
        Dim startTicks = DateTime.Now.Ticks

#Region " Load Parameters using SQLParameters() "

        resultItem.Parameters = resultItem.SQLParameters

#End Region


        Try

          APSV.ShowDALHourGlass?.Invoke()

          If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(db.ConnectionError)
          End If

          cmd = New SqlClient.SqlCommand
          cmd.Connection = db.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = resultItem.QueryTimeout
          cmd.CommandText = resultItem.ProcName


#Region " Add Parameters "

          cmd.Parameters.AddRange(resultItem.SQLParameters.ToArray)

#End Region


          da.SelectCommand = cmd

          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()


#Region " MaxRows "

          ' With MaxRows 500 and 620 rows returned, IsMaxRows is set and rows 1 to 500 are kept.
          ' With MaxRows 0 and any rows returned, an empty table with the same columns is kept.
          If dt.Rows.Count > resultItem.MaxRows Then
            resultItem.IsMaxRows = True
            dt = If(resultItem.MaxRows <= 0, dt.Clone(), dt.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable)
          End If

#End Region


          resultItem.MasterData = dt


          CacheItemList.Add(resultItem)


          resultItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlClient.SqlException

          resultItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

        Catch ex As Exception

          resultItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

        Finally

          If db IsNot Nothing Then
            db.CloseConn()
          End If
          db.Dispose()
          da.Dispose()

        End Try


        ' On failure the item is returned as it is, skipping the max-rows callback and ApplyLinq;
        ' it was never cached, because Add comes after Fill.
        If Not resultItem.Success Then

          Return resultItem

        End If

      End If

#End Region


      ' Lets the host react to a truncated result, whether it came from the cache or from the
      ' database.
      If resultItem.IsMaxRows Then
        APSV.HandleDALIsMaxRows?.Invoke(resultItem)
      End If

      ' Applies the request filters to the returned data, which is needed because a cached item
      ' may hold a wider set than was asked for.
      Return resultItem.ApplyLinq(IsActive, MachineRangeID)


    Finally

      APSV.HideDALHourGlass?.Invoke()

    End Try

  End Function


#End Region


#Region " Action Procs "


  ''' <summary>
  ''' Saves one machine range; MachineRangeID is passed as InputOutput so that the ID the procedure
  ''' returns ends up in ReturnValue.
  ''' </summary>
  Public Function Save(ByVal IsActive As Boolean, ByVal MachineRangeID As Integer?, ByVal MachineRangeName As String) As ProcResult
    Dim Parameters As New List(Of SqlClient.SqlParameter)


#Region " Prepare Error Handling "

    Dim webUserName As String = Nothing

#End Region


#Region " Update Last Activity Date Time "

    APSV.LastActivityDateTime = DateTime.Now

#End Region


    Try

#Region " Load Parameters "

      Parameters.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
      Parameters.Add(ParameterHelper.CreateParameter("MachineRangeID", SqlDbType.Int, ParameterDirection.InputOutput, MachineRangeID))
      Parameters.Add(ParameterHelper.CreateParameter("MachineRangeName", SqlDbType.VarChar, ParameterDirection.Input, MachineRangeName))

#End Region


      Dim result As New ProcResult() With {
                .ProcName = "usp_SaveMachineRange",
                .RootName = "MachineRange",
                .Parameters = Parameters,
                .ProcType = Enums.ProcType.SAVE
      }

      APSV.ShowDALHourGlass?.Invoke()


      Dim db As New Connection()
      Dim cmd As SqlClient.SqlCommand

      Dim startTicks = Date.Now.Ticks

      Try

        If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(db.ConnectionError)
        End If

        cmd = New SqlClient.SqlCommand
        cmd.Connection = db.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2181)
        cmd.CommandText = result.ProcName


#Region " Add Parameters "

        cmd.Parameters.AddRange(Parameters.ToArray)

#End Region


        cmd.ExecuteNonQuery()


        ' A DBNull output becomes an exception, which the general Catch below records through
        ' Finalise, so the caller gets a failed result rather than an exception.
        If cmd.Parameters("@MachineRangeID").Value Is DBNull.Value Then

          Throw New Exception("No value was returned for MachineRangeID")

        Else
          result.ReturnValue = CType(cmd.Parameters("@MachineRangeID").Value, Integer?)
        End If


        result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)


      Catch ex As SqlClient.SqlException

        result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

      Catch ex As Exception

        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

      Finally

        ' Runs in Finally, so related caches are cleared even when the save failed, and before the
        ' connection is closed.
        CacheExpiry.ExpireSaveRelatedCache()

        If db IsNot Nothing Then
          db.CloseConn()
        End If
        db.Dispose()

      End Try

      Return result

    Finally
      ' The outer Finally hides the hourglass even if building the parameters throws before the
      ' hourglass was shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function


#End Region


  ''' <summary>
  ''' Deletes one machine range by ID; unlike Save it reads no output, and success depends only on
  ''' whether ExecuteNonQuery throws.
  ''' </summary>
  Public Function Delete(ByVal MachineRangeID As Integer?) As ProcResult
    Dim Parameters As New List(Of SqlClient.SqlParameter)


#Region " Prepare Error Handling "

    Dim webUserName As String = Nothing

#End Region


#Region " Update Last Activity Date Time "

    APSV.LastActivityDateTime = DateTime.Now

#End Region


    Try

#Region " Load Parameters "

      Parameters.Add(ParameterHelper.CreateParameter("MachineRangeID", SqlDbType.Int, ParameterDirection.Input, MachineRangeID))

#End Region


      Dim result As New ProcResult() With {
        .ProcName = "usp_DeleteMachineRange",
        .RootName = "MachineRange",
        .Parameters = Parameters,
        .ProcType = Enums.ProcType.DELETE
      }

      APSV.ShowDALHourGlass?.Invoke()


      Dim db As New Connection()
      Dim cmd As SqlClient.SqlCommand

      Dim startTicks = Date.Now.Ticks

      Try

        If Not db.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(db.ConnectionError)
        End If

        cmd = New SqlClient.SqlCommand
        cmd.Connection = db.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2176)
        cmd.CommandText = result.ProcName


#Region " Add Parameters "

        cmd.Parameters.AddRange(Parameters.ToArray)

#End Region


        cmd.ExecuteNonQuery()


        result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)


      Catch ex As SqlClient.SqlException

        result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)

      Catch ex As Exception

        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)

      Finally

        ' Caches are cleared on success and on failure, as in Save.
        CacheExpiry.ExpireDeleteRelatedCache()

        If db IsNot Nothing Then
          db.CloseConn()
        End If
        db.Dispose()

      End Try

      Return result

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try


  End Function


End Class

End Namespace
