' Runs the usp_Permissions_ProcessDBUser_PasswordResetRequest stored procedure as a process call
' and returns a ProcResult describing the outcome. Execute builds the three input parameters and
' opens a connection from the supplied credentials. It then runs the procedure without reading
' rows and gathers server info messages through Proc_InfoMessage into a per-call buffer that is
' attached to the result. Connection and execution errors are recorded in the result instead of
' being thrown, and process-related cache expiry runs after each run.
Imports MIRELIA.Common.DAL.Framework
Imports System.Text
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports System.Data
Imports System.Collections.Concurrent

Namespace Silos.DBUser_PasswordResetRequest
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' True only when exactly one entry has this id, so no match and duplicate ids both give
        ' False.
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
      Me.CacheItemList = New BlockingCollection(Of CacheItem)
      Me.CacheName = "DBUser_PasswordResetRequest"
    End Sub
    ''' <summary>
    ''' Null ids are passed to CreateParameter as they are.
    ''' </summary>
    Public Function Execute(Optional DBUserID? As Integer = Nothing, Optional WebUID? As Integer = Nothing, Optional IsMissingLogin As Boolean = False) As ProcResult
      Dim pList As New List(Of SqlParameter)
      Dim webUserName As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now
      Try
        pList.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
        pList.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
        pList.Add(ParameterHelper.CreateParameter("IsMissingLogin", SqlDbType.Bit, ParameterDirection.Input, IsMissingLogin))
        Dim procResult As New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_PasswordResetRequest", .RootName = "DBUser_PasswordResetRequest", .Parameters = pList, .ProcType = Constants.Enums.ProcType.PROCESS}
        APSV.ShowDALHourGlass?.Invoke()
        Dim newConn As New Connection
        Dim cmd As New SqlCommand
        Dim startTime As Long = DateTime.Now.Ticks
        ' Reset on each call so the result carries only the messages raised by this run.
        _infoMessage = New StringBuilder
        Try
          If newConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            cmd.Connection = newConn.Conn
          Else
            ' A failed open lands in the general Exception handler below and is recorded in the
            ' result like any other error.
            Throw New Exception(newConn.ConnectionError)
          End If
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(21143)
          cmd.CommandText = procResult.ProcName
          cmd.Parameters.AddRange(pList.ToArray)
          ' Attached before executing so that PRINT and low-severity messages from the procedure
          ' are collected.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()
          procResult.Finalise(webUserName, startTime)
        Catch ex As SqlException
          ' SqlExceptions go into a different optional argument of Finalise than other exceptions.
          procResult.Finalise(webUserName, startTime, , , ex)
        Catch ex As Exception
          procResult.Finalise(webUserName, startTime, , ex)
        Finally
          procResult.Information = _infoMessage
          ' Connection stays Nothing when OpenConn failed, so detaching is guarded.
          If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          MIRELIA.Common.DAL.Silos.DBUser_PasswordResetRequest.CacheExpiry.ExpireProcessRelatedCache() : If newConn IsNot Nothing Then newConn.CloseConn()
          newConn.Dispose()
        End Try
        Return procResult
      Finally
        ' Pairs with the Show call above and runs even if something escapes the inner block.
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
  End Class
End Namespace
