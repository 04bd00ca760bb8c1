' Calls the usp_Permissions_ProcessDBUser_Verified stored procedure with a user id and a web user
' id, and returns a ProcResult. Execute opens a connection with the credentials given at
' construction and runs the procedure. It then reads back the user id left in the input/output
' parameter, and Proc_InfoMessage collects server info messages during the run. Errors are
' captured into the result instead of thrown, and the cleanup path calls ExpireProcessRelatedCache
' and closes the connection whatever the outcome.
Option Explicit On
Option Strict On

Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUser_Verified

    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "DBUser_Verified"
        Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
            Get
                ' Counts matches across the whole collection and answers True only for exactly
                ' one, so both a missing id and an id stored twice give False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(ByVal appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional DBUserID As Integer? = Nothing,
       Optional WebUID As Integer? = Nothing) As ProcResult
            Dim procParams As New List(Of SqlParameter)
            Dim webUserName As String = Nothing
            ' Recorded first, so a call counts as activity even when it fails.
            APSV.LastActivityDateTime = Now
            Try
                ' Only DBUserID is InputOutput, so it is the one value read back after execution;
                ' WebUID is only sent in.
                procParams.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
                procParams.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
                Dim returnValue As New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_Verified", .RootName = "DBUser_Verified", .Parameters = procParams, .ProcType = Enums.ProcType.PROCESS}
                APSV.ShowDALHourGlass?.Invoke
                Dim dbconn As New Connection
                Dim cmd As New SqlCommand
                Dim startTime As Long = Now.Ticks
                _infoMessage = New StringBuilder
                ' Everything from opening the connection to reading the output sits in this Try,
                ' so SQL and other errors end up in the ProcResult rather than reaching the
                ' caller.
                Try
                    If Not dbconn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbconn.ConnectionError)
                    End If
                    cmd.Connection = dbconn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' The timeout is looked up per key through the data layer rather than fixed
                    ' here.
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(21149)
                    cmd.CommandText = returnValue.ProcName
                    cmd.Parameters.AddRange(procParams.ToArray)
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()
                    ' An output of DBNull yields ReturnValue Nothing, and a value such as 17
                    ' becomes Integer? 17.
                    If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then
                        returnValue.ReturnValue = Nothing
                    Else
                        returnValue.ReturnValue = CType(cmd.Parameters("@DBUserID").Value, Integer?)
                    End If
                    returnValue.Finalise(webUserName, startTime, writeToErrorLog:=False)
                Catch exSql As SqlException
                    returnValue.Finalise(webUserName, startTime, sqlException:=exSql, writeToErrorLog:=False)
                Catch ex As Exception
                    returnValue.Finalise(webUserName, startTime, Nothing, ex, writeToErrorLog:=False)
                Finally
                    ' Set in Finally, so messages raised before an error are kept in the result.
                    returnValue.Information = _infoMessage
                    If Not cmd.Connection Is Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs in Finally, so caches are expired even when the procedure or the
                    ' connection failed.
                    CacheExpiry.ExpireProcessRelatedCache
                    If dbconn IsNot Nothing Then
                        dbconn.CloseConn()
                    End If
                    dbconn.Dispose
                End Try
                return returnValue
            Finally
                ' Runs after the inner cleanup on every exit path, including an exception raised
                ' while the parameters are being built.
                APSV.HideDALHourGlass?.Invoke
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
