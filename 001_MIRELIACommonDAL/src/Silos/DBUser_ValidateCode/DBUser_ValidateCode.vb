' Calls the usp_Permissions_ProcessDBUser_ValidateCode stored procedure with a user id, a
' validation code, the password-reset and verify flags and a web user id, and returns a ProcResult
' describing the outcome. Execute builds the parameters and opens a connection with the
' credentials given to the constructor. It then runs the procedure and reads back the user id left
' in the input/output parameter. While the command runs, Proc_InfoMessage gathers server info
' messages into a per-call builder. Database and connection errors are recorded in the result
' rather than thrown, and the cleanup path always calls ExpireProcessRelatedCache and closes the
' connection.
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUser_ValidateCode

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_ValidateCode"
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' True only when exactly one entry has the id. With entries 5, 7 and 7,
                ' CacheExists(5) is True, while CacheExists(7) and CacheExists(9) are both False.
                ' Each call scans the whole collection.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' The credentials are kept and reused to open a fresh connection on every Execute call.
        ''' </summary>
        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional DBUserID As Integer? = Nothing,
       Optional IsPasswordReset As Boolean = False,
       Optional IsVerify As Boolean = False,
       Optional ValidationCode As String = Nothing,
       Optional WebUID As Integer? = Nothing) As ProcResult
            Dim procParams As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            ' The activity time is stamped before any database work, so even a call that fails
            ' counts as activity.
            APSV.LastActivityDateTime = Now
            Try
                ' DBUserID is InputOutput, so the caller's value (or Nothing) goes in, and
                ' whatever the procedure leaves there becomes ReturnValue below.
                procParams.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                procParams.Add(Helpers.ParameterHelper.CreateParameter("IsPasswordReset", SqlDbType.Bit, ParameterDirection.Input, IsPasswordReset))
                procParams.Add(Helpers.ParameterHelper.CreateParameter("IsVerify", SqlDbType.Bit, ParameterDirection.Input, IsVerify))
                procParams.Add(Helpers.ParameterHelper.CreateParameter("ValidationCode", SqlDbType.VarChar, ParameterDirection.Input, ValidationCode))
                procParams.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                Dim returnValue As New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_ValidateCode", .RootName = "DBUser_ValidateCode", .Parameters = procParams, .ProcType = Enums.ProcType.PROCESS}
                ' The ?. operator skips the call when no delegate is assigned. The matching Hide
                ' sits in the outer Finally, so it runs on every exit.
                APSV.ShowDALHourGlass?.Invoke
                Dim dbconn As New Connection
                Dim cmd As New SqlCommand
                Dim startTime As Long = Now.Ticks
                ' A new builder is created for each call. The handler appends to whichever builder
                ' this field holds when a message arrives, so two concurrent Execute calls on one
                ' instance would share it.
                _infoMessage = New StringBuilder
                Try
                    ' A failed open becomes an exception carrying the connection's error text, and
                    ' the general Catch records it in the result.
                    If Not dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbconn.ConnectionError)
                    End If
                    cmd.Connection = dbconn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout comes from the data layer's lookup for this key instead of the
                    ' SqlCommand default.
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(21148)
                    cmd.CommandText = returnValue.ProcName
                    cmd.Parameters.AddRange(procParams.ToArray)
                    ' The handler is attached before ExecuteNonQuery, so messages the procedure
                    ' raises while running are captured.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    ' A null output maps to Nothing; otherwise the value is converted, so 42 from
                    ' the server gives ReturnValue 42.
                    If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then
                        returnValue.ReturnValue = Nothing
                    Else
                        returnValue.ReturnValue = CType(cmd.Parameters("@DBUserID").Value, Integer?)
                    End If
                    ' writeToErrorLog is False on all three paths, so success and failure alike
                    ' are reported only through the returned ProcResult.
                    returnValue.Finalise(webUserName, startTime, writeToErrorLog:=False)
                Catch exSql As SqlException
                    returnValue.Finalise(webUserName, startTime, sqlException:=exSql, writeToErrorLog:=False)
                Catch ex As Exception
                    returnValue.Finalise(webUserName, startTime, Nothing, ex, writeToErrorLog:=False)
                Finally
                    ' The messages are attached in Finally, so text raised before a failure is
                    ' still returned.
                    returnValue.Information = _infoMessage
                    If Not cmd.Connection Is Nothing Then
                        ' Detaching keeps this instance's handler from staying subscribed to the
                        ' connection's event after the call.
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Inside this namespace the name resolves to the CacheExpiry class declared
                    ' below.
                    CacheExpiry.ExpireProcessRelatedCache
                    If dbconn IsNot Nothing Then
                        dbconn.CloseConn()
                    End If
                    dbconn.Dispose
                End Try
                return returnValue
            Finally
                APSV.HideDALHourGlass?.Invoke
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
        End Sub
    End Class

End Namespace
