' Runs one stored procedure from three optional inputs and returns a `ProcResult` that carries
' timing, any caught error and the server's info messages. The constructor stores the credentials,
' and `Execute` uses them to open a new connection on each call. During execution
' `Proc_InfoMessage` appends server messages to `_infoMessage`, which `Execute` creates fresh and
' then attaches to the result. Whether the call succeeds or fails, the related caches are expired,
' the connection is closed and the hourglass callback is hidden.
Imports System.Collections.Concurrent

Namespace Silos.DBUser_ForcedLogOutDateTime

    Public Class API

#Region " Class Variables and Properties "

        ''' <summary>
        ''' Set once in the constructor and read on every `Execute` to open the connection.
        ''' </summary>
        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Shared by `Execute`, which replaces it per call, and `Proc_InfoMessage`, which fills it.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
#End Region

#Region " Cache Variables and Properties "

        Friend Property CacheItemList As New BlockingCollection(Of DAL.Framework.CacheItem)
        Friend Property CacheName As String = "DBUser_ForcedLogOutDateTime"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has this id. No match or duplicates both give
                ' False, so two items with id 5 give a count of 2, which returns False.
                Return CacheItemList.Where(Function(item As DAL.Framework.CacheItem) (item.CacheItemID = id)).Count = 1
            End Get
        End Property

#End Region

#Region " Constructors and Destructors "

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)

            _appDbCredentials = appDbCredentials

        End Sub

#End Region

        Public Function Execute(
                                    Optional DBUserID As Integer? = Nothing,
                                    Optional LogOutNotes As String = Nothing,
                                    Optional UserRoleID As Integer? = Nothing
                                        ) As DAL.Framework.ProcResult


            ' --- PREPARE FOR PROCESS EXECUTION ---

            Dim spParams As New List(Of SqlClient.SqlParameter)
            ' Never assigned, so `Finalise` always receives Nothing for the user name.
            Dim webUserName As String = Nothing

            ' Updated first, so the activity time moves even when the call later fails.
            MIRELIA.Common.Helpers.APSV.LastActivityDateTime = DateTime.Now

            ' This outer Try exists so the hourglass is hidden even if building parameters or the
            ' result throws.
            Try

                ' Add all parameters
                spParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
                spParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("LogOutNotes", SqlDbType.VarChar, ParameterDirection.Input, LogOutNotes))
                spParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))


                Dim spResult As New DAL.Framework.ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_ForcedLogOutDateTime",
                                                                   .RootName = "DBUser_ForcedLogOutDateTime",
                                                                    .Parameters = spParams,
                                                                    .ProcType = DAL.Constants.Enums.ProcType.PROCESS}

                '--------------------------------------------------

                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                ' Both objects are created before the inner Try, so the Finally can always dispose
                ' them.
                Dim cn As New DAL.Framework.Connection
                Dim sc As New SqlClient.SqlCommand
                ' Start time in ticks, which `Finalise` uses to work out the call's duration.
                Dim startDateTime As Long = DateTime.Now.Ticks

                ' A new buffer for each call keeps earlier messages out.
                _infoMessage = New Text.StringBuilder
                Try

                    ' Attempt to open connection
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        ' A failed open becomes a general `Exception`, so it reaches the second
                        ' Catch and is recorded through the fourth `Finalise` argument, not the
                        ' SQL slot.
                        Throw New Exception(cn.ConnectionError)
                    End If

                    With sc
                        .Connection = cn.Conn
                        .CommandType = CommandType.StoredProcedure

                        ' The query timeout is fetched from the data layer by this number instead
                        ' of being fixed here.
                        .CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(18199)

                        .CommandText = spResult.ProcName
                        .Parameters.AddRange(spParams.ToArray)

                        ' The handler is attached before execution so server messages raised during
                        ' the procedure are captured.
                        AddHandler .Connection.InfoMessage, AddressOf Proc_InfoMessage

                        ' Execute the process
                        .ExecuteNonQuery()

                    End With

                    ' Capture stats of calling the Stored Procedure
                    spResult.Finalise(webUserName, startDateTime)

                Catch ex As SqlClient.SqlException

                    ' SQL errors go in the fifth argument and other errors in the fourth, so
                    ' callers can tell the two apart.
                    spResult.Finalise(webUserName, startDateTime, Nothing, Nothing, ex)

                Catch ex As Exception

                    spResult.Finalise(webUserName, startDateTime, Nothing, ex)

                Finally

                    ' Assigned in Finally, so messages captured before a failure are still
                    ' returned.
                    spResult.Information = _infoMessage

                    ' RemoveHandler during Finally so that no Error is swallowed if thrown
                    If sc.Connection IsNot Nothing Then RemoveHandler sc.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' Related caches are expired whether or not the procedure succeeded.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                    sc.Dispose()

                End Try

                ' Errors from execution are recorded in the result rather than thrown, so callers
                ' inspect `spResult` to learn the outcome.
                Return spResult

            Finally

                ' The `?.Invoke` skips this call when no hide callback is set, and it runs on
                ' every exit path.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
            ' Adds each server message on its own line to the buffer of the current call.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
