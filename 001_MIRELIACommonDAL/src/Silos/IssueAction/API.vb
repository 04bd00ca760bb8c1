' Reads, saves and deletes issue actions through three stored procedures, using the one set of
' database credentials given to the constructor. Get works cache-first: it drops expired items
' from CacheItemList and reuses the newest item whose ActionID matches the request. Otherwise it
' loads usp_GetIssueAction into a DataTable capped at MaxRows and caches it. Save and Delete each
' open their own connection, run a non-query procedure, record the outcome on a ProcResult through
' Finalise, and call a CacheExpiry method from their Finally blocks whether or not the call
' succeeded. Errors raised while talking to the database are recorded on the returned object
' rather than thrown.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Data.SqlClient

Namespace Silos.IssueAction

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' There is one cache per API instance. ActionID is compared only at lookup time, so items for
    ''' different ActionIDs can sit in the list together.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "IssueAction"

    ''' <summary>
    ''' True only when exactly one cached item has this CacheItemID; zero matches and duplicate
    ''' matches both give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' ActionID Nothing is passed unchanged to the new item and to the match check, so a call
    ''' without an id reuses only items for which GeneralHelpers.ExactMatch(item.ActionID, Nothing)
    ''' holds.
    ''' </summary>
    Function [Get](Optional ActionID As Integer? = Nothing) As CacheItem
        Dim cacheItem As CacheItem = New CacheItem(ActionID)
        cacheItem.ProcName = "usp_GetIssueAction"
        cacheItem.RootName = "IssueAction"
        cacheItem.RootDisplayName = "IssueAction"
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now

        Try

            ' Count is captured once. Each pass takes one item and puts it back only while its
            ' ExpiryDateTime is still in the future, so expired items leave the cache before any
            ' lookup.
            For i As Integer = 1 To CacheItemList.Count
                Dim result As CacheItem = Nothing
                If CacheItemList.TryTake(result) AndAlso result.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(result)
            Next

            ' Walks from the latest expiry down and stops at the first item that matches the
            ' requested ActionID. Both branches apply the same match test, so truncated and
            ' complete items are reused alike.
            For Each item In (From item2 In CacheItemList Order By item2.ExpiryDateTime Descending)
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.ActionID, ActionID) Then
                        cacheItem = item
                        Exit For
                    End If
                Else
                    If Not GeneralHelpers.ExactMatch(item.ActionID, ActionID) Then Continue For
                    cacheItem = item
                    Exit For
                End If
            Next

            ' This branch runs when no cached item matched, so the item built from the caller's
            ' ActionID is loaded.
            If cacheItem.MasterData Is Nothing Then
                'Set cache load parameters
                cacheItem.CacheItemID = DateTime.Now.Ticks
                ' Timeout, expiry minutes and row cap all come from the data layer under one
                ' shared key; Save and Delete read their timeouts under other keys.
                cacheItem.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2230)
                cacheItem.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2230)
                cacheItem.MaxRows = APSV.DataLayer.GetMaxRows(2230)
                Dim connection As New Connection()
                Dim sqlCMD1 As SqlCommand
                Dim sqlDA As SqlDataAdapter = New SqlDataAdapter()
                Dim data As DataTable = New DataTable()
                Dim start_p As Long = DateTime.Now.Ticks
                cacheItem.Parameters = cacheItem.SQLParameters
                Try
                    APSV.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception carrying ConnectionError, so it reaches
                    ' the generic catch and Finalise records it like any other failure.
                    If Not connection.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
                    sqlCMD1 = New SqlCommand With {
                    .Connection = connection.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = cacheItem.QueryTimeout,
                    .CommandText = cacheItem.ProcName
                }
                    sqlCMD1.Parameters.AddRange(cacheItem.SQLParameters.ToArray())
                    sqlDA.SelectCommand = sqlCMD1
                    'Load the master cache ------------------------------------------------
                    data.BeginLoadData()
                    sqlDA.Fill(data)
                    data.EndLoadData()
                    ' Example: with MaxRows 500 and 620 rows, IsMaxRows is set and rows 1 to 500
                    ' are kept. With MaxRows Nothing, the table stays whole, because the
                    ' comparison with Nothing is not True.
                    Dim rowcount As Integer = data.Rows.Count
                    'Add meta data to cacheitem
                    If rowcount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        ' With MaxRows 0, an empty table with the same columns is kept.
                        data = If(cacheItem.MaxRows.Value <= 0, data.Clone(), (From datarow As DataRow In data Take cacheItem.MaxRows.Value).CopyToDataTable())
                    End If
                    'Load the master data
                    cacheItem.MasterData = data
                    'Add the masterdataset to the cacheitemlist
                    CacheItemList.Add(cacheItem)
                    ' Adding before Finalise means only loads that got past Fill are cached; an
                    ' earlier throw leaves the list untouched.
                    cacheItem.Finalise(webUserName, start_p)
                Catch sqlex As SqlException
                    cacheItem.Finalise(webUserName, start_p, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    cacheItem.Finalise(webUserName, start_p, Nothing, ex)
                Finally
                    ' CloseConn and Dispose run on every path, including after a failed open.
                    connection?.CloseConn()
                    connection.Dispose()
                    sqlDA.Dispose()
                End Try
                ' A failed load is returned straight away, so the max-rows handler never sees an
                ' item without data.
                If cacheItem.Success = False Then Return cacheItem
            End If
            ' This fires for reused truncated items too, not just for fresh loads.
            If cacheItem.IsMaxRows Then APSV.HandleDALIsMaxRows?.Invoke(cacheItem)
            'Give it back to the caller
            Return cacheItem
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function

    ''' <summary>
    ''' All five values go to usp_SaveIssueAction. ActionID is the only InputOutput parameter, and
    ''' the value the procedure leaves in it becomes ReturnValue.
    ''' </summary>
    Function Save(ActionDetails As String, ActionID As Integer?, AddedByUID As Integer?, IssueID As Integer?, JobID As Integer?) As ProcResult
        Dim SQLParams As List(Of SqlParameter) = New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now

        Try
            SQLParams.Add(ParameterHelper.CreateParameter("ActionDetails", SqlDbType.VarChar, ParameterDirection.Input, ActionDetails))
            SQLParams.Add(ParameterHelper.CreateParameter("ActionID", SqlDbType.Int, ParameterDirection.InputOutput, ActionID))
            SQLParams.Add(ParameterHelper.CreateParameter("AddedByUID", SqlDbType.Int, ParameterDirection.Input, AddedByUID))
            SQLParams.Add(ParameterHelper.CreateParameter("IssueID", SqlDbType.Int, ParameterDirection.Input, IssueID))
            SQLParams.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

            ' The result carries the procedure name, the parameter list and ProcType SAVE back to
            ' the caller.
            Dim procResult As ProcResult = New ProcResult() With {.ProcName = "usp_SaveIssueAction", .RootName = "IssueAction", .Parameters = SQLParams, .ProcType = Enums.ProcType.SAVE}

            ' This is shown only after the parameters are built; if building them throws, the
            ' outer Finally still calls the hide callback.
            APSV.ShowDALHourGlass?.Invoke()

            Dim connection As Connection = New Connection()
            Dim sqlCMD1 As SqlCommand
            ' These start ticks reach Finalise on both the success path and the failure paths.
            Dim start_p As Long = DateTime.Now.Ticks
            Try
                'Open the connection
                If Not connection.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
                'Init the command
                sqlCMD1 = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2233), .CommandText = procResult.ProcName}
                sqlCMD1.Parameters.AddRange(SQLParams.ToArray)
                'Execute the stored procedure
                sqlCMD1.ExecuteNonQuery()
                'Fetch the @ActionID return parameter
                If sqlCMD1.Parameters("@ActionID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ActionID")
                ' The DBNull check just above throws into the generic catch, so a procedure that
                ' sets no id yields a failed result rather than a DBNull ReturnValue. The lookup
                ' relies on the parameter being named "@ActionID".
                procResult.ReturnValue = sqlCMD1.Parameters("@ActionID").Value
                procResult.Finalise(webUserName, start_p)
            Catch sqlex As SqlException
                procResult.Finalise(webUserName, start_p, Nothing, Nothing, sqlex)
            Catch ex As Exception
                procResult.Finalise(webUserName, start_p, Nothing, ex)
            Finally
                'Expire the relevant cache
                CacheExpiry.ExpireSaveRelatedCache()
                ' The save-related cache expiry just above runs on every outcome, including a
                ' failed open, before the connection is closed.
                connection?.CloseConn()
                connection.Dispose()
            End Try
            ' The result is returned on success and failure alike; the outcome is whatever
            ' Finalise recorded.
            Return procResult
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    ''' <summary>
    ''' Deletes by ActionID through usp_DeleteIssueAction, with a timeout read under its own
    ''' data-layer key. ActionID is input only here, so nothing is read back after the call.
    ''' </summary>
    Function Delete(ActionID As Integer?) As ProcResult
        Dim SQLParams As List(Of SqlParameter) = New List(Of SqlParameter)
        Dim webUserName As String = Nothing
        APSV.LastActivityDateTime = DateTime.Now

        Try
            SQLParams.Add(ParameterHelper.CreateParameter("ActionID", SqlDbType.Int, ParameterDirection.Input, ActionID))

            ' ProcType DELETE is what marks this result apart from the similar one that Save
            ' builds.
            Dim procResult As ProcResult = New ProcResult() With {.ProcName = "usp_DeleteIssueAction", .RootName = "IssueAction", .Parameters = SQLParams, .ProcType = Enums.ProcType.DELETE}
            APSV.ShowDALHourGlass?.Invoke()

            Dim connection As Connection = New Connection()
            Dim sqlCMD1 As SqlCommand
            Dim start_p As Long = DateTime.Now.Ticks
            Try
                'Open the connection
                If Not connection.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)
                'Init the command
                sqlCMD1 = New SqlCommand With {.Connection = connection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = APSV.DataLayer.GetQueryTimeout(2235), .CommandText = procResult.ProcName}
                sqlCMD1.Parameters.AddRange(SQLParams.ToArray)
                'Execute the stored procedure
                sqlCMD1.ExecuteNonQuery()
                ' No row count or output is read; reaching this line counts as success.
                procResult.Finalise(webUserName, start_p)
            Catch sqlex As SqlException
                procResult.Finalise(webUserName, start_p, Nothing, Nothing, sqlex)
            Catch ex As Exception
                procResult.Finalise(webUserName, start_p, Nothing, ex)
            Finally
                'Expire the relevant cache
                CacheExpiry.ExpireDeleteRelatedCache()
                ' The delete-related cache expiry just above runs on every path before the
                ' connection closes.
                connection?.CloseConn()
                connection.Dispose()
            End Try
            Return procResult
        Finally
            ' This always runs, including when building the parameter throws before the hourglass
            ' was shown.
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

End Class

End Namespace
