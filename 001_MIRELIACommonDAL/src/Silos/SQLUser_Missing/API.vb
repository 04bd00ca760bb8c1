Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.SQLUser_Missing

    ''' <summary>
    ''' Data access for the users that have no database user yet: a cached read through
    ''' usp_Permissions_GetSQLUser_Missing.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SQLUser_Missing"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a cached item for the same parameters when there is one, otherwise queries the
        ''' database. A failed query returns an item with Success False, and that item is never
        ''' cached.
        ''' </summary>
        Public Function [Get]() As CacheItem

            Dim cacheitem = New CacheItem()
            cacheitem.ProcName = "usp_Permissions_GetSQLUser_Missing"
            cacheitem.RootName = "SQLUser_Missing"
            cacheitem.RootDisplayName = "SQLUser_Missing"

            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try

                ' Get rid of the stale records from the blocking collection
                For i As Integer = 1 To CacheItemList.Count
                    Dim item As CacheItem = Nothing
                    If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > Date.Now Then CacheItemList.Add(item)
                Next

                For Each item In CacheItemList.OrderByDescending(Function(n) n.ExpiryDateTime)
                    ' The procedure takes no parameters, so the latest item answers
                    cacheitem = item
                    Exit For
                Next

                ' Do we need to create this cache item?
                If cacheitem.MasterData Is Nothing Then

                    cacheitem.CacheItemID = Date.Now.Ticks
                    cacheitem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(21000)
                    cacheitem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(21000)
                    cacheitem.MaxRows = APSV.DataLayer.GetMaxRows(21000)

                    Dim conn = New Connection
                    Dim objCmd As SqlCommand
                    Dim da = New SqlDataAdapter
                    Dim dt = New DataTable
                    Dim start As Long = Date.Now.Ticks
                    cacheitem.Parameters = cacheitem.SQLParameters

                    Try

                        APSV.ShowDALHourGlass?.Invoke()
                        If conn.OpenConn(_appDbCredentials.Server,
                                         _appDbCredentials.Database,
                                         _appDbCredentials.UserName,
                                         _appDbCredentials.Password) = False Then
                            Throw New Exception(conn.ConnectionError)
                        End If

                        objCmd = New SqlCommand With {
                            .Connection = conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cacheitem.QueryTimeout,
                            .CommandText = cacheitem.ProcName
                        }
                        objCmd.Parameters.AddRange(cacheitem.SQLParameters.ToArray)
                        da.SelectCommand = objCmd

                        dt.BeginLoadData()
                        da.Fill(dt)
                        dt.EndLoadData()

                        ' Was the query truncated?
                        If dt.Rows.Count > cacheitem.MaxRows Then
                            cacheitem.IsMaxRows = True
                            dt = If(cacheitem.MaxRows <= 0, dt.Clone(), (From n In dt
                                  Take cacheitem.MaxRows).CopyToDataTable)
                        End If

                        ' Add the cache item successfully
                        cacheitem.MasterData = dt
                        CacheItemList.Add(cacheitem)
                        cacheitem.Finalise(webUserName, start)

                    Catch ex As SqlException
                        cacheitem.Finalise(webUserName, start, , , ex)
                    Catch ex As Exception
                        cacheitem.Finalise(webUserName, start, , ex)
                    Finally
                        conn?.CloseConn()
                        conn.Dispose()
                        da.Dispose()
                    End Try

                    If cacheitem.Success = False Then Return cacheitem

                End If

                If cacheitem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheitem)

                Return cacheitem

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

    End Class

    ''' <summary>
    ''' Declares no members: reading SQLUser_Missing changes nothing that other caches hold.
    ''' </summary>
    Public Class CacheExpiry

    End Class

End Namespace
