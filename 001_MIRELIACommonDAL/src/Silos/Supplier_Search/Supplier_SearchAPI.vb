' Serves Supplier_Search lookups from an in-memory cache keyed on search text and supplier id, and
' calls usp_GetSupplier_Search only when no cached item fits. Get removes expired items and picks
' the newest suitable cached item. If none fits, it runs the procedure, caps the rows at MaxRows
' and caches the new item. The chosen item is returned through its ApplyLinq with the requested
' SupplierID, and a failed fill returns the item without that step. All calls share the instance's
' BlockingCollection.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers
Imports System.Data

Namespace Silos.Supplier_Search
Public Class API
    Dim _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' All calls on this instance share this list, and BlockingCollection allows concurrent TryTake
    ''' and Add.
    ''' </summary>
    Friend Property CacheItemList As Collections.Concurrent.BlockingCollection(Of CacheItem) = New Collections.Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "Supplier_Search"
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            ' True only when exactly one cached item carries this id, which comes from
            ' DateTime.Now.Ticks at fill time.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get](Optional ByVal DBSearchText As String = Nothing, Optional ByVal SupplierID As Integer? = Nothing) As CacheItem
        Dim result As New CacheItem(DBSearchText, SupplierID)
        result.ProcName = "usp_GetSupplier_Search"
        result.RootName = "Supplier_Search"
        result.RootDisplayName = "Supplier_Search"
        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try
            'Clear expired items first
            For i As Integer = 1 To CacheItemList.Count
                Dim item As CacheItem = Nothing
                If CacheItemList.TryTake(item) AndAlso item.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(item)
            Next

            ' Orders by latest expiry first, so the most recent matching fill is used.
            For Each item In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' A capped item lacks the rows past MaxRows, so it is reused only when search text
                ' and SupplierID match exactly.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.DBSearchText, DBSearchText) AndAlso
                    GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then
                        result = item
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    ' Among uncapped items, the search text must match. An item cached with no
                    ' SupplierID serves any SupplierID. Example: an item cached with SupplierID
                    ' Nothing serves a request for supplier 7.
                    If item.DBSearchText <> DBSearchText Then Continue For
                    If item.SupplierID.HasValue AndAlso Not GeneralHelpers.ExactMatch(item.SupplierID, SupplierID) Then Continue For
                    result = item
                    Exit For
                End If
            Next

            ' Still Nothing means no cached item was chosen and result is the new item from the
            ' start of Get.
            If result.MasterData Is Nothing Then
                result.CacheItemID = DateTime.Now.Ticks
                ' The timeout, expiry and row cap are all read with the key 10452.
                result.QueryTimeout = APSV.DataLayer.GetQueryTimeout(10452)
                result.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(10452)
                result.MaxRows = APSV.DataLayer.GetMaxRows(10452)

                Dim conn = New DAL.Framework.Connection
                Dim da As New SqlClient.SqlDataAdapter
                Dim dt As New DataTable
                Dim cmdTime As Long = DateTime.Now.Ticks

                ' Records its own parameter list, because each read of SQLParameters builds a new
                ' one.
                result.Parameters = result.SQLParameters

                Try
                    APSV.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                    Dim cmd As New SqlClient.SqlCommand() With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = result.QueryTimeout,
                        .CommandText = result.ProcName
                   }

                    cmd.Parameters.AddRange(result.SQLParameters.ToArray)

                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim itemCount = dt.Rows.Count

                    ' Example: MaxRows 200 with 350 rows keeps the first 200 and sets IsMaxRows.
                    ' With MaxRows 0, an empty table with the same columns is kept.
                    If itemCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dt = If(result.MaxRows <= 0, dt.Clone(), dt.AsEnumerable.Take(result.MaxRows).CopyToDataTable)
                    End If

                    ' Only a fill that reaches this point is added to the cache; an exception in
                    ' the fill skips it.
                    result.MasterData = dt
                    CacheItemList.Add(result)

                    result.Finalise(webUserName, cmdTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlClient.SqlException
                    ' SQL errors and other errors are passed to Finalise in different arguments.
                    result.Finalise(webUserName, cmdTime, Nothing, Nothing, ex, False)

                Catch ex As Exception
                    result.Finalise(webUserName, cmdTime, Nothing, ex, Nothing, False)

                Finally
                    ' Closes and disposes the connection and adapter whether the fill succeeded or
                    ' failed.
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' On failure the item goes back as it is, without ApplyLinq.
                If result.Success = False Then Return result
            End If

            ' Also runs when a capped item came from the cache, not only after a fresh fill.
            If result.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(result)

            ' Hands the requested SupplierID to the item's ApplyLinq, whichever item was chosen.
            Return result.ApplyLinq(SupplierID)
        Finally
            ' Hides the hourglass on every exit, including the early return and the path that made
            ' no database call.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

Public Class CacheExpiry

End Class
End Namespace
