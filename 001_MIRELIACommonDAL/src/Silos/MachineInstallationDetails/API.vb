Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.Helpers.APSV
Imports System.Collections.Concurrent

Namespace Silos.MachineInstallationDetails
Public Class API

#Region "Variables"

  Private ReadOnly _appDbCredentials As AppDBCredentials

#End Region

#Region "Properties"

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "MachineInstallationDetails"

  ''' <summary>
  ''' Returns True if exactly one cache item has the given ID.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Returns an instance of for the MachineInstallationDetails procedure.
  ''' </summary>
  ''' <param name="appDbCredentials">Required for authentication/authorisation.</param>
  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Functions"

  ''' <summary>
  ''' Returns an instance of the MachineInstallationDetails cache item. If the cache item has not been instantiated or if the cache has expired, then execute the usp_GetMachineInstallationDetails stored procedure, create the cache item and add to the cache item list. IsMaxRows is True if the stored procedure returns more rows than the DataLayer.GetMaxRows.
  ''' </summary>
  ''' <param name="MachineID">Filter parameter.</param>
  ''' <param name="MachineInstallationTypeID">Filter parameter.</param>
  Public Function [Get](
                                                                      Optional ByVal MachineID As Integer? = Nothing,
                                                                      Optional ByVal MachineInstallationTypeID As Integer? = Nothing
                                                                      ) As CacheItem

    Dim item As New CacheItem(MachineID, MachineInstallationTypeID)


    item.ProcName = "usp_GetMachineInstallationDetails"
    item.RootName = "MachineInstallationDetails"
    item.RootDisplayName = "MachineInstallationDetails"

    Dim webUserName As String = Nothing
    LastActivityDateTime = Date.Now

    Try

      'Purge any expired items 
      For n As Integer = 1 To CacheItemList.Count
        Dim taken As CacheItem = Nothing
        If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
      Next

      'Find the most recent matching and active cache item.
      For Each CachedItem In (From i In CacheItemList Order By i.ExpiryDateTime Descending)
        If CachedItem.IsMaxRows Then
          If ExactMatch(CachedItem.MachineID, MachineID) AndAlso
                ExactMatch(CachedItem.MachineInstallationTypeID, MachineInstallationTypeID) Then
            item = CachedItem
            Exit For
          End If
        Else
          If Not ExactMatch(CachedItem.MachineID, MachineID) Then
            Continue For
          End If
          If Not ExactMatch(CachedItem.MachineInstallationTypeID, MachineInstallationTypeID) Then
            Continue For
          End If

          item = CachedItem
          Exit For
        End If
      Next

      ' MasterData is only set by a cache hit above or by the fill below, so reaching here with
      ' Nothing means no usable match was found.
      If item.MasterData Is Nothing Then

        'Cached item has not yet been instantiated (or has expired), so fill it with data.
        item.CacheItemID = DateTime.Now.Ticks
        item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2163)
        item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2163)
        item.MaxRows = APSV.DataLayer.GetMaxRows(2163)

        Dim oConn As New Connection
        Dim cmd As SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim dt As New DataTable
        Dim started As Long = DateTime.Now.Ticks
        item.Parameters = item.SQLParameters

        Try

          ShowDALHourGlass?.Invoke()

          If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(oConn.ConnectionError)
          End If

          cmd = New SqlClient.SqlCommand With {
                                          .Connection = oConn.Conn,
                                          .CommandType = CommandType.StoredProcedure,
                                          .CommandTimeout = item.QueryTimeout,
                                          .CommandText = item.ProcName
                                              }

          cmd.Parameters.AddRange(item.SQLParameters.ToArray)

          da.SelectCommand = cmd
          ' BeginLoadData suspends notifications, index maintenance and constraints during Fill.
          ' EndLoadData restores them.
          dt.BeginLoadData()
          da.Fill(dt)
          dt.EndLoadData()

          'Is MaxRows?
          If dt.Rows.Count > item.MaxRows Then
            item.IsMaxRows = True
            ' With MaxRows 0 an empty table with the same columns is kept.
            dt = If(item.MaxRows.Value <= 0, dt.Clone(), (From row In dt Take item.MaxRows.Value).CopyToDataTable)
          End If

          item.MasterData = dt
          ' The item is cached only after a complete fill, so a failed query never enters the
          ' cache.
          CacheItemList.Add(item)

          item.Finalise(webUserName, started, Nothing, Nothing, Nothing, False)

        Catch ex As SqlClient.SqlException

          item.Finalise(webUserName, started, Nothing, Nothing, ex, False)

        Catch ex As Exception

          item.Finalise(webUserName, started, Nothing, ex, Nothing, False)

        Finally

          If oConn IsNot Nothing Then oConn.CloseConn()
          oConn.Dispose()
          da.Dispose()

        End Try

        ' A failed fill returns here, before the max-rows handler, with the error held in the
        ' item.
        If Not item.Success Then
          Return item
        End If

      End If

      ' IsMaxRows is stored on the cached item, so cache hits raise the handler as well as fresh
      ' fills.
      If item.IsMaxRows Then HandleDALIsMaxRows?.Invoke(item)
      Return item

    Finally
      HideDALHourGlass?.Invoke()
    End Try


  End Function


#End Region


End Class


End Namespace
