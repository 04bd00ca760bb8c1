Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.RemoteServerType
''' <summary>
''' Loads remote server types through a stored procedure and serves the newest unexpired entry from
''' an in-memory cache.
''' </summary>
Public Class API


#Region "Declarations"
  Private ReadOnly _appDbCredentials As AppDBCredentials
#End Region


#Region "Properties"
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "RemoteServerType"


  ''' <summary>
  ''' This is true only when exactly one cached item carries this ID. Get sets the ID from
  ''' Date.Now.Ticks at load time.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Dim Rtn As Integer = (From item In Me.CacheItemList
                            Where item.CacheItemID = id).Count
      Return (Rtn = 1)
    End Get
  End Property

#End Region

#Region "Constructor"
  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Get"
  Public Function [Get]() As CacheItem
    Dim Rtn As New CacheItem
    Rtn.ProcName = "usp_System_GetRemoteServerType"
    Rtn.RootName = "RemoteServerType"
    Rtn.RootDisplayName = "RemoteServerType"

    'Used for Caching and userActivity
    Dim webUserName As String = Nothing 'to support Admin Screen User Activity, add "Dim webUserName As String", so we can insert Log Rows when NOT using a cache item.

    ' The activity time is stamped even when the cache answers the call.
    APSV.LastActivityDateTime = Date.Now

    Try
      'Expire the cache for this user
      For i As Integer = 1 To CacheItemList.Count
        Dim Taken As CacheItem = Nothing
        If CacheItemList.TryTake(Taken) AndAlso Taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(Taken) 'NB NO CacheItemID before Expiry
      Next

      'Overwrite with the most recent instance of the Cache for this user
      'In case something still exists
      For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime) 'NB NO CacheItemID before Expiry
        ' Reuse the newest surviving entry. If none survives, Rtn keeps a Nothing MasterData and
        ' the load below runs.
        Rtn = item
        Exit For 'We only ever load one item from the CacheItemList
      Next

      'Go get the data.
      If Rtn.MasterData Is Nothing Then
        Rtn.CacheItemID = Date.Now.Ticks
        ' The same key goes to all three settings lookups, so change them together.
        Rtn.QueryTimeout = APSV.DataLayer.GetQueryTimeout(10887)
        Rtn.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(10887)
        Rtn.MaxRows = APSV.DataLayer.GetMaxRows(10887)
        Dim Conn As New Connection
        Dim Cmd As SqlCommand
        Dim Adt As New SqlDataAdapter
        Dim Tbl As New DataTable

        'We are firing this ticks so as it gets set consistently even if there are errors, rather than when it occurs.
        'If using Sync load, then set it to when the call comes back
        Dim startTicks As Long = DateTime.Now.Ticks
        'Add code to amend relevent Parameters for DB calls
        Rtn.Parameters = Rtn.SQLParameters
        Try
          APSV.ShowDALHourGlass?.Invoke()
          If Not Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(Conn.ConnectionError)
          Cmd = New SqlCommand With {.Connection = Conn.Conn, .CommandType = Data.CommandType.StoredProcedure, .CommandTimeout = Rtn.QueryTimeout, .CommandText = Rtn.ProcName}
          'Add the parameters (whether Linq or Non-Linq) to the Command
          Cmd.Parameters.AddRange(Rtn.SQLParameters.ToArray)
          Adt.SelectCommand = Cmd
          Tbl.BeginLoadData()
          Adt.Fill(Tbl)
          Tbl.EndLoadData()
          Dim rowCount As Integer = Tbl.Rows.Count
          ' Rows beyond MaxRows are dropped and IsMaxRows is flagged. For example, with MaxRows
          ' 500 and 620 rows returned, the first 500 are kept. If MaxRows has no value, the
          ' comparison yields Nothing and no cap applies.
          If rowCount > Rtn.MaxRows Then
            Rtn.IsMaxRows = True
            Tbl = If(Rtn.MaxRows.Value <= 0, Tbl.Clone(), Tbl.AsEnumerable.Take(Rtn.MaxRows.Value).CopyToDataTable)
          End If
          Rtn.MasterData = Tbl
          ' Only a fill that completes is cached. Failures go to Finalise with their exception and
          ' are never added.
          CacheItemList.Add(Rtn)
          Rtn.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
        Catch SQLEx As SqlException
          Rtn.Finalise(webUserName, startTicks, Nothing, Nothing, SQLEx, False)
        Catch ex As Exception
          Rtn.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          ' The connection and adapter are released on every path, including SQL errors.
          If Conn IsNot Nothing Then Conn.CloseConn()
          Conn.Dispose()
          Adt.Dispose()
        End Try
        ' A failed load returns early, before the max-rows callback.
        If Not Rtn.Success Then Return Rtn
      End If
      If Rtn.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(Rtn)
      Return Rtn
    Finally
      ' The hourglass is hidden on every exit, including cache hits where it was never shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function
#End Region

End Class
End Namespace
