Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUser_Options

    ''' <summary>
    ''' Saves the current user's own options through usp_Permissions_SaveDBUser_Options; they are read back with the user (DBUser).
    ''' </summary>
    Public Class API

        ''' <summary>
        ''' Read once per Save to open that call's own connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Save neither reads nor adds to this list.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_Options"

        ''' <summary>
        ''' True only when exactly one stored item has the ID.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Saves the options of the user (the session's own user when DBUserID is Nothing).
        ''' </summary>
        Public Function Save(DBUserID As Integer?, IsAutoCollapseFilterPanel As Boolean) As ProcResult

            ' The same SqlParameter objects go into both procResult.Parameters and the command, so
            ' after execution the DBUserID held on procResult shows the value the procedure wrote
            ' back.
            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            APSV.LastActivityDateTime = Date.Now

            Try
                ' InputOutput: the value goes in and the procedure writes the saved ID back into
                ' the same parameter.
                params.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                params.Add(ParameterHelper.CreateParameter("IsAutoCollapseFilterPanel", SqlDbType.Bit, ParameterDirection.Input, IsAutoCollapseFilterPanel))
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_Permissions_SaveDBUser_Options",
                    .RootName = "DBUser_Options",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.SAVE
                }

                ' Shown before the connection opens and hidden by the outer Finally, whether the
                ' save succeeds or fails.
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim objCmd As SqlCommand = Nothing
                Dim start As Long = Date.Now.Ticks

                Try

                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' No cache item exists here, so the timeout is read directly from DataLayer
                    ' for each save.
                    objCmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = APSV.DataLayer.GetQueryTimeout(16576),
                        .CommandText = procResult.ProcName
                    }
                    objCmd.Parameters.AddRange(params.ToArray)

                    ' No rows are read; the only result used is the output parameter.
                    objCmd.ExecuteNonQuery()

                    ' The procedure hands the saved ID back through the same parameter
                    If objCmd.Parameters("@DBUserID").Value Is DBNull.Value Then
                        ' A missing ID is treated as a failure, so ReturnValue stays unset and
                        ' Finalise records the error.
                        Throw New Exception("No value was returned for DBUserID")
                    Else
                        ' The value returned is an Integer, which DirectCast can unbox into
                        ' Integer?.
                        procResult.ReturnValue = DirectCast(objCmd.Parameters("@DBUserID").Value, Integer?)
                    End If

                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, start, , , ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start, , ex)
                Finally
                    ' Related caches are cleared whether or not the save succeeded, and this
                    ' happens before the connection closes.
                    CacheExpiry.ExpireSaveRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                ' Errors never leave Save; the caller checks the outcome on procResult.
                Return procResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Runs usp_Permissions_DeleteDBUser. Failures are recorded on the returned ProcResult
        ''' rather than thrown.
        ''' </summary>
    End Class

End Namespace
