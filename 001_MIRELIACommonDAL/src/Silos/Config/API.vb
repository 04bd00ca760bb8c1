' Reads and saves the system configuration through two stored procedures. Get works cache-first:
' expired items are purged from CacheItemList, the item with the latest expiry is reused, and only
' on a miss is usp_System_GetConfig run, its rows trimmed to the configured maximum and the item
' cached. The result is then passed through the item's ApplyLinq with the requested ConfigID. Save
' sends every config field to usp_System_SaveConfig, reads back the ConfigID the procedure
' returns, and calls CacheExpiry.ExpireSaveRelatedCache afterwards. Errors raised while connecting
' or executing are recorded on the returned object through Finalise instead of being thrown.
Imports MIRELIA.Common.Helpers.APSV
Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Helpers
Imports System.Threading.Thread
Imports System.ComponentModel
Imports System.Data.Common

Namespace Silos.Config

 Public Class API

#Region "Declarations"

  Private ReadOnly _appDbCredentials As AppDBCredentials

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Config"
#End Region

#Region "Properties"

  ''' <summary>
  ''' True only when exactly one cached item has this ID, so a duplicate ID reads as absent.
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

  ''' <summary>
  ''' The cache is not keyed by ConfigID: one cached item serves every ConfigID value, and the ID is
  ''' applied only at the ApplyLinq step on the way out.
  ''' </summary>
  Public Function [Get](Optional ByVal ConfigID As Integer? = Nothing) As CacheItem
   Dim retItem = New CacheItem
   retItem.ProcName = "usp_System_GetConfig"
   retItem.RootName = "Config"
   retItem.RootDisplayName = "Config"
   Dim webUserName As String = Nothing

   LastActivityDateTime = Date.Now

   Try

    ' Remove expired items first
    Dim removeitem As CacheItem = Nothing
    ' Rotates through the collection once, taking each item and re-adding it only if its expiry is
    ' still in the future; the bound is read once before looping.
    For pass As Integer = 1 To CacheItemList.Count
     If CacheItemList.TryTake(removeitem) AndAlso removeitem.ExpiryDateTime > Date.Now Then CacheItemList.Add(removeitem)
    Next

    ' Get the latest item
    For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
     retItem = item
     Exit For
    Next

    ' Go to SQL if no cache available
    If retItem.MasterData Is Nothing Then ' Call DAL
     ' The tick count at load time becomes the item's ID, which CacheExists looks up.
     retItem.CacheItemID = Date.Now.Ticks
     retItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2236)
     retItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2236)
     retItem.MaxRows = APSV.DataLayer.GetMaxRows(2236)
     Dim conn As New Connection
     Dim cmd As SqlClient.SqlCommand
     Dim da As New SqlClient.SqlDataAdapter
     Dim dt As New DataTable
     Dim startTicks As Long = Date.Now.Ticks
     retItem.Parameters = retItem.SQLParameters

     Try
      ShowDALHourGlass?.Invoke()
      ' A failed open is turned into an exception so that it lands in the general catch and is
      ' recorded by Finalise like any other failure.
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
      ' If MaxRows is Nothing the comparison yields Nothing and the block is skipped. For example,
      ' MaxRows 50 with 80 rows keeps rows 1 to 50 and sets IsMaxRows, while MaxRows 0 gives an
      ' empty table with the same columns, since CopyToDataTable cannot copy zero rows.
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

    ' Also runs on cache hits, because IsMaxRows stays set on the cached item.
    If retItem.IsMaxRows Then HandleDALIsMaxRows?.Invoke(retItem)

    Return retItem.ApplyLinq(ConfigID)

   Finally
    ' Runs on every exit, including cache hits where ShowDALHourGlass was never invoked.
    HideDALHourGlass?.Invoke()
   End Try

  End Function

  ''' <summary>
  ''' Parameters are built outside the inner Try, so an exception there reaches the caller instead
  ''' of being recorded on a ProcResult.
  ''' </summary>
  Public Function Save(ApplicationTitle As String, CompanyEmailAddress As String, _
   CompanyFooterText As String, ConfigID As Integer?, CurrentDateTime As Date?, OrderNumberPrefix As String, _
   QuotePriceDetailsText As String, QuoteResponsibilityText As String, QuoteServiceExchangeText As String, _
   ReportFileFolder As String, TestEmailAddress As String, ReportAddressText As String, ReportContactText As String) As Framework.ProcResult
   Dim parameters As New List(Of SqlClient.SqlParameter)
   Dim webUserName As String = Nothing

   LastActivityDateTime = Date.Now

   Try

    parameters.Add(CreateParameter("ApplicationTitle", SqlDbType.VarChar, ParameterDirection.Input, ApplicationTitle))
    parameters.Add(CreateParameter("CompanyEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, CompanyEmailAddress))
    parameters.Add(CreateParameter("CompanyFooterText", SqlDbType.VarChar, ParameterDirection.Input, CompanyFooterText))
    ' ConfigID is InputOutput so that the procedure can return the ID it saved, which becomes
    ' ReturnValue.
    parameters.Add(CreateParameter("ConfigID", SqlDbType.Int, ParameterDirection.InputOutput, ConfigID))
    parameters.Add(CreateParameter("CurrentDateTime", SqlDbType.DateTime, ParameterDirection.Input, CurrentDateTime))
    parameters.Add(CreateParameter("OrderNumberPrefix", SqlDbType.VarChar, ParameterDirection.Input, OrderNumberPrefix))
    parameters.Add(CreateParameter("QuotePriceDetailsText", SqlDbType.VarChar, ParameterDirection.Input, QuotePriceDetailsText))
    parameters.Add(CreateParameter("QuoteResponsibilityText", SqlDbType.VarChar, ParameterDirection.Input, QuoteResponsibilityText))
    parameters.Add(CreateParameter("QuoteServiceExchangeText", SqlDbType.VarChar, ParameterDirection.Input, QuoteServiceExchangeText))
    parameters.Add(CreateParameter("ReportFileFolder", SqlDbType.VarChar, ParameterDirection.Input, ReportFileFolder))
    parameters.Add(CreateParameter("TestEmailAddress", SqlDbType.VarChar, ParameterDirection.Input, TestEmailAddress))
    parameters.Add(CreateParameter("ReportAddressText", SqlDbType.VarChar, ParameterDirection.Input, ReportAddressText))
    parameters.Add(CreateParameter("ReportContactText", SqlDbType.VarChar, ParameterDirection.Input, ReportContactText))

    Dim retProc As New Framework.ProcResult With {.ProcName = "usp_System_SaveConfig", .RootName = "Config", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.SAVE}

    ShowDALHourGlass?.Invoke()

    Dim conn As New Connection
    Dim cmd As SqlClient.SqlCommand
    Dim startTicks As Long = Date.Now.Ticks

    Try

     If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
      Throw New Exception(conn.ConnectionError)
     End If
     cmd = New SqlClient.SqlCommand With {.Connection = conn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2257), .CommandText = retProc.ProcName}
     cmd.Parameters.AddRange(parameters.ToArray)
     cmd.ExecuteNonQuery()

     ' The lookup by "@ConfigID" depends on CreateParameter giving the parameter that name; a
     ' DBNull result is treated as a failure and recorded through the general catch.
     If cmd.Parameters("@ConfigID").Value Is DBNull.Value Then
      Throw New Exception("No value was returned for ConfigID")
     Else
      retProc.ReturnValue = CType(cmd.Parameters("@ConfigID").Value, Integer?)
     End If

     'SQL, Ok
     retProc.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

    Catch ex As SqlClient.SqlException
     retProc.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
    Catch ex As Exception
     retProc.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
    Finally
     ' Runs whether the save succeeded or failed, and before the connection is closed.
     CacheExpiry.ExpireSaveRelatedCache()
     If Not conn Is Nothing Then conn.CloseConn()
     conn.Dispose()
    End Try

    Return retProc

   Finally
    HideDALHourGlass?.Invoke()
   End Try

  End Function

#End Region

 End Class

End Namespace
