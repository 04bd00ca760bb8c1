' Serves the simple client list from an in-memory cache and calls usp_GetClient_SimpleList only
' when no unexpired item is cached. Get first purges expired items, then returns the item with the
' latest expiry. On a miss it runs the query, trims rows to the configured maximum, adds the
' result to CacheItemList and records the outcome with Finalise. The hourglass callbacks bracket
' the work, and HandleDALIsMaxRows is raised when rows were cut.
Imports MIRELIA.Common.Helpers.APSV
Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Helpers
Imports System.Threading.Thread
Imports System.ComponentModel
Imports System.Data.Common

Namespace Silos.Client_SimpleList

 Public Class API

#Region "Declarations"

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Client_SimpleList"
#End Region

#Region "Properties"

  ''' <summary>
  ''' True only when exactly one cached item has this ID; no match and a duplicate ID both give
  ''' False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
   Get
    Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
   End Get
  End Property

#End Region

#Region "Methods"

  Public Sub New(appDbCredentials As Framework.AppDBCredentials)
   _appDbCredentials = appDbCredentials
  End Sub

  Public Function [Get]() As CacheItem
   Dim retItem = New CacheItem
   retItem.ProcName = "usp_GetClient_SimpleList"
   retItem.RootName = "Client_SimpleList"
   retItem.RootDisplayName = "Client_SimpleList"
   Dim webUserName As String = Nothing

   LastActivityDateTime = Date.Now

   Try

    ' Remove expired items first
    For index As Integer = 1 To CacheItemList.Count
     Dim removeitem As CacheItem = Nothing
     If CacheItemList.TryTake(removeitem) AndAlso removeitem.ExpiryDateTime > Date.Now Then CacheItemList.Add(removeitem)
    Next

    ' Get the latest item
    For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
     retItem = item
     Exit For
    Next

    ' Go to SQL if no cache available
    If retItem.MasterData Is Nothing Then ' Call DAL
     retItem.CacheItemID = Date.Now.Ticks
     retItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(15111)
     retItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(15111)
     retItem.MaxRows = APSV.DataLayer.GetMaxRows(15111)
     Dim conn As New Connection
     Dim cmd As SqlClient.SqlCommand
     Dim da As New SqlClient.SqlDataAdapter
     Dim dt As New DataTable
     Dim startTicks As Long = Date.Now.Ticks
     retItem.Parameters = retItem.SQLParameters

     Try
      ShowDALHourGlass?.Invoke()
      If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
       Throw New Exception(conn.ConnectionError)
      End If
      cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = retItem.QueryTimeout, .CommandText = retItem.ProcName}
      cmd.Parameters.AddRange(retItem.SQLParameters.ToArray)
      da.SelectCommand = cmd
      dt.BeginLoadData()
      da.Fill(dt)
      dt.EndLoadData()

      'Only 'load' up to maximum rows per page setting
      Dim count As Integer = dt.Rows.Count
      ' With MaxRows 100 and 250 rows returned, the first 100 are kept and IsMaxRows is set; a
      ' MaxRows of 0 or less keeps only the columns, and a MaxRows of Nothing makes the test false
      ' so all rows stay.
      If (count > retItem.MaxRows) Then
       retItem.IsMaxRows = True
       dt = If(retItem.MaxRows.Value <= 0, dt.Clone(), dt.AsEnumerable().Take(retItem.MaxRows.Value).CopyToDataTable())
      End If
      retItem.MasterData = dt
      CacheItemList.Add(retItem)

      'SQL, Ok
      retItem.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

     Catch ex As SqlClient.SqlException
      retItem.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
     Catch ex As Exception
      retItem.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
     Finally
      If Not conn Is Nothing Then conn.CloseConn()
      conn.Dispose()
      da.Dispose()
     End Try

     'SQL, Error
     If Not retItem.Success Then Return retItem

    End If

    If retItem.IsMaxRows Then HandleDALIsMaxRows?.Invoke(retItem)

    Return retItem

   Finally
    HideDALHourGlass?.Invoke()
   End Try

  End Function

#End Region

 End Class

End Namespace
