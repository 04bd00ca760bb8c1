' Runs the usp_Permissions_ProcessDBUser_PasswordResetRequestAll stored procedure with a single
' IsSQLServer bit and returns a ProcResult holding its outcome and any server info messages.
' Execute opens a connection from the stored credentials and runs the procedure without reading
' rows. It records errors in the result instead of throwing them, then closes the connection and
' calls CacheExpiry once the run ends. CacheExpiry.ExpireProcessRelatedCache is the hook for that
' call, and in this namespace it does nothing.
Imports MIRELIA.Common.DAL.Framework
Imports System.Text
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports System.Data
Imports System.Collections.Concurrent

Namespace Silos.DBUser_PasswordResetRequestAll
  Public Class API
    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As BlockingCollection(Of CacheItem)
    Friend Property CacheName As String
    Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        ' Exactly one matching entry is required, so duplicates give False.
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property
    Public Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
      Me.CacheItemList = New BlockingCollection(Of CacheItem)
      Me.CacheName = "DBUser_PasswordResetRequestAll"
    End Sub
    Public Function Execute(Optional IsSQLServer As Boolean = False) As ProcResult
      Dim pList As New List(Of SqlParameter)
      Dim webUserName As String = Nothing
      APSV.LastActivityDateTime = DateTime.Now
      Try
        ' The default False is still sent as a bit, so the procedure always receives a value.
        pList.Add(ParameterHelper.CreateParameter("IsSQLServer", SqlDbType.Bit, ParameterDirection.Input, IsSQLServer))
        Dim procResult As New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_PasswordResetRequestAll", .RootName = "DBUser_PasswordResetRequestAll", .Parameters = pList, .ProcType = Constants.Enums.ProcType.PROCESS}
        APSV.ShowDALHourGlass?.Invoke()
        Dim newConn As New Connection
        Dim cmd As New SqlCommand
        ' Passed to Finalise as the start of this run, and it is taken before the connection
        ' opens.
        Dim startTime As Long = DateTime.Now.Ticks
        _infoMessage = New StringBuilder
        Try
          If newConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            cmd.Connection = newConn.Conn
          Else
            Throw New Exception(newConn.ConnectionError)
          End If
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(21144)
          cmd.CommandText = procResult.ProcName
          cmd.Parameters.AddRange(pList.ToArray)
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' No rows are read, so only errors and info messages shape the result.
          cmd.ExecuteNonQuery()
          procResult.Finalise(webUserName, startTime)
        Catch ex As SqlException
          procResult.Finalise(webUserName, startTime, , , ex)
        Catch ex As Exception
          procResult.Finalise(webUserName, startTime, , ex)
        Finally
          ' Set in Finally so that messages collected before a failure still reach the caller.
          procResult.Information = _infoMessage
          If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Cache expiry runs before the connection closes, on success and failure alike.
          MIRELIA.Common.DAL.Silos.DBUser_PasswordResetRequestAll.CacheExpiry.ExpireProcessRelatedCache() : If newConn IsNot Nothing Then newConn.CloseConn()
          newConn.Dispose()
        End Try
        Return procResult
      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function
    ''' <summary>
    ''' Appends each server message on its own line to the buffer of the current call.
    ''' </summary>
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub
  End Class
  ''' <summary>
  ''' Has an empty body, so the call made after each Execute does no work here.
  ''' </summary>
  Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
    End Sub
  End Class
End Namespace
