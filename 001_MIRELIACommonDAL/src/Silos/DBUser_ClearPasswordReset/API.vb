' Runs the stored procedure usp_System_ProcessDBUser_ClearPasswordReset with no parameters and
' returns a ProcResult describing the outcome. Execute opens a connection from the constructor's
' credentials and collects server info messages through Proc_InfoMessage. Whatever the outcome, it
' then expires the process-related caches, closes the connection and hides the hourglass.
Imports System.Text
Imports System.Collections.Concurrent
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUser_ClearPasswordReset
Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Rebuilt at the start of each Execute and filled by Proc_InfoMessage. Two concurrent Execute
  ''' calls on one instance would therefore share and mix their messages.
  ''' </summary>
  Private _infoMessage As StringBuilder

  Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)()
  Friend Property CacheName As String = "DBUser_ClearPasswordReset"
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' True only when exactly one cached item has the ID. No match and duplicates (two items with
      ' ID 5) both give False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function Execute() As ProcResult
    Dim commandParameters As New List(Of SqlClient.SqlParameter)
    Dim webUserName As String = Nothing
    Dim procResult As ProcResult

    APSV.LastActivityDateTime = Date.Now()

    Try
      procResult = New ProcResult() With {.ProcName = "usp_System_ProcessDBUser_ClearPasswordReset",
                                          .RootName = "DBUser_ClearPasswordReset",
                                          .Parameters = commandParameters,
                                          .ProcType = ENUMS.ProcType.PROCESS}

      APSV.ShowDALHourGlass?.Invoke()
      Dim connection As New DAL.Framework.Connection()
      Dim command As New SqlClient.SqlCommand
      Dim start As Long = Date.Now().Ticks

      ' init InfoText
      _infoMessage = New StringBuilder

      Try
        ' A failed open becomes a general Exception carrying the connection error, so the second
        ' Catch records it in procResult instead of letting it escape.
        If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

        command.Connection = connection.Conn
        command.CommandType = CommandType.StoredProcedure
        command.CommandTimeout = APSV.DataLayer.GetQueryTimeout(21154)
        command.CommandText = procResult.ProcName

        command.Parameters.AddRange(commandParameters.ToArray())

        ' create the SqlInfoMessageEventHandler
        AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

        command.ExecuteNonQuery()

        ' Finalise gets the tick count taken before the connection was opened. webUserName is
        ' never assigned and stays Nothing.
        procResult.Finalise(webUserName, start)

      Catch ex As SqlClient.SqlException
        procResult.Finalise(webUserName, start, sqlException:=ex)

      Catch ex As Exception
        procResult.Finalise(webUserName, start, exception:=ex)

      Finally

        ' store the Proc InfoText
        procResult.Information = _infoMessage

        ' dispose of the SqlInfoMessageEventHandler
        If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

        ' notify the user to re-load their data (either from a PARTIAL CacheList OR ELSE completely if FULL CacheList)!
        CacheExpiry.ExpireProcessRelatedCache()

        ' close database connection
        If connection IsNot Nothing Then connection.CloseConn()

        connection.Dispose()

      End Try

      ' Exceptions from the procedure never reach the caller: both Catch blocks record them in
      ' procResult, which comes back with the info messages attached.
      Return procResult
    Finally
      ' Sits in the outer Finally, so the hourglass is hidden even if the cleanup throws.
      APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
    ' holds the Proc InfoText
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class
End Namespace
