' Runs the login stored procedure for a database user and returns its outcome as a ProcResult.
' Execute builds four parameters, opens a connection from the credentials given to the
' constructor, and runs the procedure. It reads the user ID back from the input-output parameter
' and collects server info messages through Proc_InfoMessage into a shared builder. On every path
' it then clears a wide set of data-layer caches through CacheExpiry and closes the connection,
' with the hourglass shown before the work and hidden after it.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.Login
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Rebuilt at the start of each Execute call and filled by Proc_InfoMessage; as an instance
        ''' field it would be shared by overlapping calls on one instance.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Login"
        ''' <summary>
        ''' True only when exactly one cached item has this ID; none or a duplicate ID gives False.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional DBUserID As Integer? = Nothing, Optional IsTwoFactorLogin As Boolean = False, Optional MachineName As String = Nothing, Optional ProcessID As Integer? = Nothing) As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            ' Stamped before any database work, so even a call that fails counts as activity.
            Common.Helpers.APSV.LastActivityDateTime = Date.Now

            Try

                ' Build the parameters

                parameters.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("IsTwoFactorLogin", SqlDbType.Bit, ParameterDirection.Input, IsTwoFactorLogin))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("MachineName", SqlDbType.VarChar, ParameterDirection.Input, MachineName))
                parameters.Add(Helpers.ParameterHelper.CreateParameter("ProcessID", SqlDbType.Int, ParameterDirection.Input, ProcessID))

                Dim proc As New ProcResult With {.ProcName = "usp_Permissions_ProcessLogin", .RootName = "Login", .Parameters = parameters, .ProcType = Constants.Enums.ProcType.PROCESS}

                Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks
                _infoMessage = New Text.StringBuilder
                Try
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(21152)
                    cmd.CommandText = proc.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)
                    ' Server messages raised while the command runs are appended to _infoMessage;
                    ' the handler is removed in Finally so it is not left attached to the
                    ' connection.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    ' The procedure writes the resulting user ID back into @DBUserID; a database
                    ' NULL becomes Nothing in ReturnValue rather than going through the Integer?
                    ' conversion.
                    If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then
                        proc.ReturnValue = Nothing
                    Else
                        proc.ReturnValue = CType(cmd.Parameters("@DBUserID").Value, Integer?)
                    End If

                    proc.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' Failures are recorded in the result rather than thrown: SQL errors and other
                    ' errors go into separate Finalise arguments, and the caller still gets proc
                    ' back.
                    proc.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
                Catch e As Exception
                    proc.Finalise(webUserName, startTicks, Nothing, e, Nothing, False)
                Finally
                    proc.Information = _infoMessage
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Caches are cleared even when the procedure failed, because this Finally
                    ' block runs on success and on failure.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return proc

            Finally
                ' The outer Finally hides the hourglass even if building the parameters throws
                ' before it is shown.
                Common.Helpers.APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
