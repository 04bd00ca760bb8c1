' Runs the usp_ProcessAddress_DeleteOrphans stored procedure with no parameters and returns a
' ProcResult. Server info messages are gathered into a per-run buffer. Whether the call succeeds
' or throws, Execute finalises the result, attaches those messages, passes the silo's cache lists
' to Clear and closes the connection. The hourglass is hidden after all of this.
Imports MIRELIA.Common.DAL.Silos.Address_DeleteOrphans
Imports MIRELIA.Common.DAL.Framework

Imports System.Data.SqlClient

Namespace Silos.Address_DeleteOrphans
Public Class API

#Region "Members"

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As Text.StringBuilder

#End Region

#Region "Cache"

#Region "Properties"

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Address_DeleteOrphans"

#End Region

#Region "Indexers"

  ''' <summary>
  ''' Returns True only when exactly one item has the ID. No match gives False, and so does a
  ''' duplicate: two items with ID 5 give Count 2, which is False.
  ''' </summary>
  ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#End Region

#Region "Constructor"

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Execute Process"

  Public Function Execute() As ProcResult

    Dim sqlParameters As New List(Of SqlParameter)
    Dim webUserName As String = Nothing

    Common.Helpers.APSV.LastActivityDateTime = Date.Now

    Try

      Dim procResult As New ProcResult With {.ProcName = "usp_ProcessAddress_DeleteOrphans", .RootName = Me.CacheName, .Parameters = sqlParameters, .ProcType = Constants.Enums.ProcType.PROCESS}

      Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

      Using connection As New DAL.Framework.Connection()

        Dim command As New SqlCommand

        Dim startTime As Long = Date.Now.Ticks

        Try

          _infoMessage = New Text.StringBuilder()

          ' A failed open throws here, before Connection is assigned. The general catch then
          ' finalises with that error, and the RemoveHandler guard below skips.
          If Not connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(connection.ConnectionError)

          command.Connection = connection.Conn
          command.CommandType = CommandType.StoredProcedure
          command.CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(10446)
          command.CommandText = procResult.ProcName
          command.Parameters.AddRange(sqlParameters.ToArray)

          ' The handler is attached before execution so that PRINT and low-severity messages from
          ' the procedure reach the buffer.
          AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

          command.ExecuteNonQuery()

          procResult.Finalise(webUserName, startTime, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlException
          ' This catch must stay ahead of the general one. Its exception goes into a different
          ' Finalise slot.
          procResult.Finalise(webUserName, startTime, Nothing, Nothing, sqlEx, False)
        Catch ex As Exception
          procResult.Finalise(webUserName, startTime, Nothing, ex, Nothing, False)
        Finally
          procResult.Information = Me._infoMessage
          If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' Because this sits in Finally, the caches are expired even when the procedure failed.
          ' If this call throws, the exception escapes Execute, but the outer Finally still hides
          ' the hourglass.
          CacheExpiry.ExpireProcessRelatedCache()
          connection?.CloseConn()
        End Try

      End Using

      Return procResult

    Finally
      Common.Helpers.APSV.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    Me._infoMessage.AppendLine(e.Message)
  End Sub

#End Region

End Class
End Namespace
