' Gives cached read access and save/delete calls for client records, each run as a stored
' procedure. Get drops expired entries from CacheItemList, reuses a cached CacheItem whose
' criteria cover the request, and otherwise queries usp_GetClient, caps the rows at MaxRows and
' caches the result. Save and Delete run usp_SaveClient and usp_DeleteClient as non-queries, then
' call CacheExpiry whatever the outcome. Every public method stamps APSV.LastActivityDateTime and
' hides the hourglass in an outer Finally. Exceptions raised once the connection is being opened
' are not rethrown; they are passed to Finalise on the returned object.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.Client

''' <summary>
''' Each instance keeps its own cache, so two API objects never share cached results.
''' </summary>
Public Class API

  ''' <summary>
  ''' Set once by the constructor and used for every connection this class opens.
  ''' </summary>
  Private ReadOnly _appDbCredentials As AppDBCredentials

  ''' <summary>
  ''' Only Get changes this collection: it takes out expired items and adds freshly filled ones.
  ''' CacheExists reads it.
  ''' </summary>
  Friend Property CacheItemList As BlockingCollection(Of CacheItem)
  Friend Property CacheName As String

  ''' <summary>
  ''' Counts the items carrying this id and returns True only when there is exactly one, so both
  ''' zero and duplicate ids give False.
  ''' </summary>
  Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item)
        Return item.CacheItemID = id
      End Function).Count = 1
    End Get
  End Property

  ''' <summary>
  ''' The cache starts empty, so the first Get on a new instance always goes to the database.
  ''' </summary>
  Public Sub New(ByVal appDbCredentials As AppDBCredentials)

    Me.CacheItemList = New BlockingCollection(Of CacheItem)
    Me.CacheName = "Client"
    Me._appDbCredentials = appDbCredentials

  End Sub

  ''' <summary>
  ''' The four criteria do two jobs: they pick a reusable cached item, and they feed ApplyLinq,
  ''' which narrows whichever item is returned.
  ''' </summary>
  Public Overloads Function [Get] (Optional ByVal DBSearchText As String = Nothing, Optional ByVal ClientID As Integer? = Nothing, Optional ByVal MainRegionID As Integer? = Nothing, Optional ByVal RelationshipContactUID As Integer? = Nothing) As CacheItem

    ' If no cached item matches, this new item is the one filled and cached. Its MasterData stays
    ' Nothing until the fill succeeds, and the check below relies on that.
    Dim item As CacheItem = New CacheItem(DBSearchText, ClientID, MainRegionID, RelationshipContactUID)
    item.ProcName = "usp_GetClient"
    item.RootName = "Client"
    item.RootDisplayName = "Client"

    ' webUserName is never assigned, so Nothing is what reaches Finalise.
    Dim webUserName As String = Nothing : APSV.LastActivityDateTime = Date.Now

    Try

      '#############################################################################################################
      '## Expiry of CacheItems:
      '#############################################################################################################
      For iCheck As Integer = 1 To CacheItemList.Count
        ' Each item is taken out and put back only if its ExpiryDateTime is still in the future.
        ' The upper bound is read once when the loop starts, so each item present then is visited
        ' once, and an item expiring exactly now is dropped.
        Dim ItemToCheck As CacheItem = Nothing
        ' If TryTake finds nothing, the check short-circuits and that pass does nothing.
        If CacheItemList.TryTake(ItemToCheck) AndAlso ItemToCheck.ExpiryDateTime > Date.Now Then CacheItemList.Add(ItemToCheck)
      Next

      '#############################################################################################################
      '## Check whether a cached version of the query exists with the given parameters:
      '#############################################################################################################
      For Each cachedItem As CacheItem In CacheItemList.OrderByDescending(Function(bi) bi.ExpiryDateTime)
        '##-----------------------------------------------------------------------------------------------------
        If cachedItem.IsMaxRows Then
          '## if _IsMaxRows:
          '## Check whether the search criteria matches the item:
          If GeneralHelpers.ExactMatch(cachedItem.DBSearchText, DBSearchText) AndAlso
           GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) AndAlso
           GeneralHelpers.ExactMatch(cachedItem.MainRegionID, MainRegionID) AndAlso
           GeneralHelpers.ExactMatch(cachedItem.RelationshipContactUID, RelationshipContactUID) Then
            '## Exact match found:
            item = cachedItem
            ' A truncated item holds only MaxRows rows, so it is reused only when all four
            ' criteria match exactly. Items are walked in descending ExpiryDateTime order, so the
            ' first hit is the longest-lived one.
            Exit For
          End If
        Else
          '## if not _IsMaxRows:
          '## Check whether the search criteria matches the item:
          If cachedItem.DBSearchText <> DBSearchText Then Continue For
          ' On a complete item, a Nothing criterion means that column was not filtered, so the
          ' item covers any requested value. For example, cached ClientID Nothing with requested 7
          ' is reused, and ApplyLinq then keeps the rows for 7. Cached 5 with requested 7 is
          ' skipped.
          If cachedItem.ClientID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(cachedItem.ClientID, ClientID) Then Continue For
          ' Same rule for MainRegionID: a cached value must equal the requested one, but a cached
          ' Nothing accepts anything.
          If cachedItem.MainRegionID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(cachedItem.MainRegionID, MainRegionID) Then Continue For
          ' Same rule for RelationshipContactUID. The search text above must always be equal,
          ' because rows cannot be narrowed by it afterwards.
          If cachedItem.RelationshipContactUID IsNot Nothing AndAlso Not GeneralHelpers.ExactMatch(cachedItem.RelationshipContactUID, RelationshipContactUID) Then Continue For
          '## Exact or contained match found:
          item = cachedItem
          ' A complete item may have been fetched with fewer filters than this request. ApplyLinq
          ' trims it down to the request.
          Exit For
        End If
        '##-----------------------------------------------------------------------------------------------------
      Next

      ' Nothing here means no cached item matched, because items only enter the cache after
      ' MasterData has been set.
      If item.MasterData Is Nothing Then

        '#############################################################################################################
        '## Fetch cache parameters:
        '#############################################################################################################
        item.CacheItemID = Date.Now.Ticks
        ' The tick count at fetch time becomes the item's id, which CacheExists looks up.
        item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2301)
        ' Procedure id 2301 selects the timeout, cache lifetime and row cap used for this fetch.
        item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2301)
        item.MaxRows = APSV.DataLayer.GetMaxRows(2301)

        '#############################################################################################################
        '## Fetch data from the database server:
        '#############################################################################################################

        Dim cnn As Connection = New Connection()
        Dim da As SqlDataAdapter = New SqlDataAdapter()
        Dim cmd As SqlCommand
        Dim dt As DataTable = New DataTable()
        Dim startTicks As Long
        Dim iNumberReturnedRows As Integer

        startTicks = Date.Now.Ticks
        ' The parameters are recorded on the item as well as added to the command below.
        item.Parameters = item.SQLParameters
        Try
          '#############################################################################################################
          '## Try opening the database connection:
          '#############################################################################################################
          APSV.ShowDALHourGlass?.Invoke()
          ' A failed open becomes a plain Exception carrying cnn.ConnectionError. The general
          ' Catch handles it, so no cache entry is made.
          If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnn.ConnectionError)
          '#############################################################################################################
          '----------------------------------------------
          '-- Set up the SQL Command and it's parameters:
          '----------------------------------------------
          cmd = New SqlCommand()
          cmd.Connection = cnn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          ' The timeout comes from the item, which was given the value configured for 2301.
          cmd.CommandTimeout = item.QueryTimeout
          cmd.CommandText = item.ProcName
          cmd.Parameters.AddRange(item.SQLParameters.ToArray)
          '----------------------------------------------
          da.SelectCommand = cmd
          '----------------------------------------------
          '--------------------------
          ' Fill the data table.
          '--------------------------
          dt.BeginLoadData()
          ' BeginLoadData and EndLoadData bracket the fill, so constraint checks run once at the
          ' end instead of per row.
          da.Fill(dt)
          dt.EndLoadData()
          ' The full row count is taken before any truncation, so the MaxRows check below compares
          ' the true size.
          iNumberReturnedRows = dt.Rows.Count
          ' Only a count above MaxRows is flagged. With MaxRows 500, 620 rows keep the first 500
          ' and set IsMaxRows, while exactly 500 rows stay unflagged. If MaxRows is 0 and any row
          ' comes back, an empty table with the same columns is kept.
          If iNumberReturnedRows > item.MaxRows Then
            '--------------------------
            ' Rows Exceeded.
            '--------------------------
            item.IsMaxRows = True
            ' CopyToDataTable throws when its source has no rows, so a cap of zero or less uses
            ' Clone instead: the columns are kept and the rows dropped.
            dt = If(item.MaxRows <= 0, dt.Clone(), dt.AsEnumerable.Take(item.MaxRows).CopyToDataTable)
          End If
          '--------------------------
          ' Assign fetched data to cache item object.
          '--------------------------
          item.MasterData = dt
          '--------------------------
          CacheItemList.Add(item)
          '----------------------------------------------
          item.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

        Catch ex As SqlException
          ' A SQL failure goes to Finalise in a different argument slot from other exceptions.
          ' Either way the item was never added to CacheItemList, because the add follows the
          ' fill.
          item.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
        Catch ex As Exception
          ' This also catches the connection-open failure raised above.
          item.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
        Finally
          ' The connection is closed and disposed, and the adapter disposed, on success and
          ' failure alike.
          If cnn IsNot Nothing Then cnn.CloseConn()
          cnn.Dispose()
          da.Dispose()
        End Try

        '## Error: ================================================================================================
        If item.Success = False Then Return item
        '#########################################################################################################

      End If

      ' The handler runs for fresh and cached truncated results alike, each time one is returned.
      If item.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(item)

      ' Only the ID criteria are applied here. The search text has already been matched exactly,
      ' or passed to the procedure.
      Return item.ApplyLinq(ClientID, MainRegionID, RelationshipContactUID)

    Finally
      ' This runs on every exit from Get, including the early return on failure and a cache hit
      ' where the hourglass was never shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' Every field is sent to the procedure on each call. The ClientID that comes back is returned in
  ''' ReturnValue.
  ''' </summary>
  Public Function Save (ByVal ApplicationCode As String, ByVal BusinessCode As String, ByVal ClientID As Integer?, ByVal ClientName As String, ByVal ClientNotes As String, ByVal InvoiceAddressID As Integer?, ByVal IsRepeatCustomer As Boolean, ByVal MainAddressID As Integer?, ByVal MaterialCode As String, ByVal NatureOfBusiness As String, ByVal NumberOfEmployees As Integer?, ByVal RelationshipContactUID As Integer?, ByVal TelephoneNumber As String, ByVal VATNumber As String) As ProcResult

    Dim sqlParameters As List(Of SqlParameter) = New List(Of SqlParameter)
    Dim webUserName As String = Nothing : APSV.LastActivityDateTime = Date.Now

    Try

      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ApplicationCode", SqlDbType.VarChar, ParameterDirection.Input, ApplicationCode))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("BusinessCode", SqlDbType.VarChar, ParameterDirection.Input, BusinessCode))
      ' ClientID is the only InputOutput parameter, so the procedure can hand back a client's id,
      ' for example a new one when Nothing was passed.
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.InputOutput, ClientID))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientName", SqlDbType.VarChar, ParameterDirection.Input, ClientName))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientNotes", SqlDbType.VarChar, ParameterDirection.Input, ClientNotes))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("InvoiceAddressID", SqlDbType.Int, ParameterDirection.Input, InvoiceAddressID))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsRepeatCustomer", SqlDbType.Bit, ParameterDirection.Input, IsRepeatCustomer))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("MainAddressID", SqlDbType.Int, ParameterDirection.Input, MainAddressID))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("MaterialCode", SqlDbType.VarChar, ParameterDirection.Input, MaterialCode))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NatureOfBusiness", SqlDbType.VarChar, ParameterDirection.Input, NatureOfBusiness))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("NumberOfEmployees", SqlDbType.Int, ParameterDirection.Input, NumberOfEmployees))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("RelationshipContactUID", SqlDbType.Int, ParameterDirection.Input, RelationshipContactUID))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("TelephoneNumber", SqlDbType.VarChar, ParameterDirection.Input, TelephoneNumber))
      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("VATNumber", SqlDbType.VarChar, ParameterDirection.Input, VATNumber))

      ' This id is used only to look up the command timeout.
      Const procID As Integer = 2302

      ' The ProcResult is built before the connection opens, so even a failed save returns one
      ' with ProcName and Parameters set.
      Dim retResultObject As New ProcResult With {
          .ProcName = "usp_SaveClient",
          .RootName = "Client",
          .Parameters = sqlParameters,
          .ProcType = Constants.Enums.ProcType.SAVE
          }
      '----------------------------------------------------------------------------------------
      '--  Save Data.
      '----------------------------------------------------------------------------------------
      APSV.ShowDALHourGlass?.Invoke()
      '----------------------------------------------------------------------------------------
      Dim cnn As Connection = New Connection()
      Dim cmd As SqlCommand
      Dim startTicks As Long

      startTicks = Date.Now.Ticks
      Try

        ' A failed open throws here and lands in the general Catch, just as in Get.
        If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnn.ConnectionError)
        cmd = New SqlCommand
        cmd.Connection = cnn.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(procID)
        cmd.CommandText = retResultObject.ProcName
        cmd.Parameters.AddRange(sqlParameters.ToArray)
        '----------------------------------------------------------------------------------------
        cmd.ExecuteNonQuery()
        '-- Set the parameter value of inputoutput parameters so it is reflected in the source code that calls this method.
        '---------------------------------------------------------------------------------------------------------------------------
        If cmd.Parameters("@ClientID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ClientID")
        ' The DBNull check must come first because DirectCast cannot turn DBNull into Integer?. A
        ' boxed Integer unboxes to Integer? without trouble.
        retResultObject.ReturnValue = DirectCast(cmd.Parameters("@ClientID").Value, Integer?)


        '-----------------------------------------------------------------------------
        retResultObject.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        ' Database errors and other errors reach Finalise in different argument slots, the same
        ' split as in Get.
        retResultObject.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
      Catch ex As Exception
        retResultObject.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
      Finally
        ' Related cache is expired even when the save failed, because this call sits in Finally.
        CacheExpiry.ExpireSaveRelatedCache()
        If cnn IsNot Nothing Then cnn.CloseConn()
        cnn.Dispose()
      End Try

      '####################################################################################################################################################

      Return retResultObject

    Finally
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  ''' <summary>
  ''' A single input parameter identifies the client. No output value is read back.
  ''' </summary>
  Public Function Delete (ByVal ClientID As Integer?) As ProcResult

    Dim sqlParameters As List(Of SqlParameter) = New List(Of SqlParameter)
    Dim webUserName As String = Nothing : APSV.LastActivityDateTime = Date.Now

    Try

      sqlParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))

      ' As in Save, this id only sets the command timeout.
      Const procID As Integer = 2300

      Dim retResultObject As New ProcResult With {
          .ProcName = "usp_DeleteClient",
          .RootName = "Client",
          .Parameters = sqlParameters,
          .ProcType = Constants.Enums.ProcType.DELETE
          }
      '----------------------------------------------------------------------------------------
      '--  Delete Data.
      '----------------------------------------------------------------------------------------
      APSV.ShowDALHourGlass?.Invoke()
      '----------------------------------------------------------------------------------------
      Dim cnn As Connection = New Connection()
      Dim cmd As SqlCommand
      Dim startTicks As Long

      startTicks = Date.Now.Ticks
      Try

        If Not cnn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(cnn.ConnectionError)
        cmd = New SqlCommand
        cmd.Connection = cnn.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(procID)
        cmd.CommandText = retResultObject.ProcName
        cmd.Parameters.AddRange(sqlParameters.ToArray)
        '----------------------------------------------------------------------------------------
        cmd.ExecuteNonQuery()


        '-----------------------------------------------------------------------------
        retResultObject.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        retResultObject.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
      Catch ex As Exception
        retResultObject.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
      Finally
        ' Related cache is expired in Finally, so it runs whether or not the delete succeeded.
        CacheExpiry.ExpireDeleteRelatedCache()
        If cnn IsNot Nothing Then cnn.CloseConn()
        cnn.Dispose()
      End Try

      '####################################################################################################################################################

      Return retResultObject

    Finally
      ' The hourglass is hidden even if building the parameter failed before it was shown.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

End Class

End Namespace
