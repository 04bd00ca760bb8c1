' Runs a parameterless stored procedure on database user passwords and returns a ProcResult.
' Execute opens a connection from the stored credentials, subscribes to the connection's
' InfoMessage event so informational messages from the server are collected in a StringBuilder,
' runs the procedure, and records success or the caught exception through Finalise. In every
' outcome the collected text is attached to the result, the handler is detached, related caches
' are cleared and the hourglass is hidden.
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.DBUserPassword_IsCurrent
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "DBUserPassword_IsCurrent"
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#Region "Execute"
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' Buffer shared by Execute and the event handler; Execute creates a new one at the start of each
  ''' run.
  ''' </summary>
  Private _infoMessage As Text.StringBuilder
  Public Function Execute() As ProcResult
    Dim parameters As New List(Of Data.SqlClient.SqlParameter)
    Dim webUserName As String = Nothing
    Common.Helpers.APSV.LastActivityDateTime = Date.Now
    Try
      Dim result = New ProcResult() With {.ProcName = "usp_Permissions_ProcessDBUserPassword_IsCurrent",
                                          .RootName = "DBUserPassword_IsCurrent",
                                          .Parameters = parameters,
                                          .ProcType = Constants.Enums.ProcType.PROCESS
                                         }
      Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
      Dim dbc As New Connection
      Dim cmd As New SqlClient.SqlCommand
      Dim startTicks As Long = Date.Now.Ticks
      Try
        _infoMessage = New Text.StringBuilder
        If Not dbc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbc.ConnectionError)
        cmd.Connection = dbc.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(21365)
        cmd.CommandText = result.ProcName
        cmd.Parameters.AddRange(parameters.ToArray)
        ' Attached after the connection opens and before execution, so messages raised while the
        ' procedure runs are captured.
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()
        result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
      Catch ex As SqlClient.SqlException
        result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
      Catch ex As Exception
        result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
      Finally
        result.Information = _infoMessage
        ' Guarded because the connection is assigned only after a successful open; if opening
        ' failed, no handler was added.
        If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        CacheExpiry.ExpireProcessRelatedCache()
        dbc?.CloseConn()
        dbc.Dispose()
      End Try
      Return result
    Finally
      Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try
  End Function

  ''' <summary>
  ''' Appends each server message as its own line in the buffer for the current run.
  ''' </summary>
  Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub
#End Region

End Class
End Namespace
