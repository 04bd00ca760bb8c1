' Runs the usp_ProcessMachineModel_MergeDuplicate stored procedure for one machine model and a
' target model, and reports the outcome as a ProcResult instead of throwing. Execute builds the
' parameters, opens a connection with the stored credentials and attaches Proc_InfoMessage so
' server messages land in _infoMessage. It then runs the procedure and reads MachineModelID back
' as the return value. Its Finally blocks attach the collected messages, detach the handler, clear
' related caches, close the connection and hide the hourglass, so these steps happen on success
' and failure alike. _infoMessage is replaced at the start of each call and shared with the
' handler.
Imports System.Text
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers

Namespace Silos.MachineModel_MergeDuplicate
  Public Class API

#Region " Constants / Enums / etc "
#End Region

#Region " Declarations "

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    Private _infoMessage As StringBuilder

#End Region

#Region " Public Properties "
#End Region

#Region " Friend Properties "

    Friend Property CacheItemList As Concurrent.BlockingCollection(Of DAL.Framework.CacheItem) = New Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)()
    Friend Property CacheName As String = "MachineModel_MergeDuplicate"

#End Region

#Region " Other Properties "

    ''' <summary>
    ''' Default property, so api(id) works; it is True only when exactly one cached item has that
    ''' ID, so zero matches and duplicate matches both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
      MyBase.New()
      Me._appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region " Public Methods "

    Public Function Execute(Optional MachineModelID As Integer? = Nothing, Optional NewMachineModelID As Integer? = Nothing) As DAL.Framework.ProcResult

      Dim paramList As New List(Of SqlClient.SqlParameter)()
      Dim webUserName As String = Nothing

      APSV.LastActivityDateTime = Date.Now

      Try

        ' InputOutput lets the procedure send a model ID back through the same parameter, which is
        ' read after execution.
        paramList.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineModelID", SqlDbType.Int, ParameterDirection.InputOutput, MachineModelID))
        paramList.Add(DAL.Helpers.ParameterHelper.CreateParameter("NewMachineModelID", SqlDbType.Int, ParameterDirection.Input, NewMachineModelID))

        Dim procResult As New DAL.Framework.ProcResult() With {
            .ProcName = "usp_ProcessMachineModel_MergeDuplicate",
            .RootName = "MachineModel_MergeDuplicate",
            .Parameters = paramList,
            .ProcType = DAL.Constants.Enums.ProcType.PROCESS
          }

        APSV.ShowDALHourGlass?.Invoke()
        Dim connProc As New DAL.Framework.Connection()
        Dim cmd As New SqlClient.SqlCommand()
        Dim executionStartTicks As Long = DateTime.Now.Ticks
        ' A fresh buffer per call.
        Me._infoMessage = New StringBuilder()
        Try
          If Not connProc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(connProc.ConnectionError)
          End If
          cmd.Connection = connProc.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(10759)
          cmd.CommandText = procResult.ProcName
          cmd.Parameters.AddRange(paramList.ToArray())
          ' The handler collects the server's informational messages into procResult.Information.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          cmd.ExecuteNonQuery()

          ' DBNull from the output parameter maps to Nothing; any other value is unboxed as
          ' Integer?.
          If cmd.Parameters("@MachineModelID").Value Is DBNull.Value Then
            procResult.ReturnValue = Nothing
          Else
            procResult.ReturnValue = DirectCast(cmd.Parameters("@MachineModelID").Value, Integer?)
          End If

          ' Set properties for result of procedure
          procResult.Finalise(webUserName, executionStartTicks, Nothing, Nothing, Nothing, False)
        Catch sex As SqlClient.SqlException
          ' SqlException goes to a different Finalise argument than other exceptions, so the
          ' result can tell database errors apart; neither is rethrown, so callers must check
          ' procResult.
          procResult.Finalise(webUserName, executionStartTicks, Nothing, Nothing, sex, False)
        Catch ex As Exception
          procResult.Finalise(webUserName, executionStartTicks, Nothing, ex, Nothing, False)
        Finally
          procResult.Information = Me._infoMessage
          ' Detaching stops any later messages on this connection from being appended to this
          ' instance's buffer.
          If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' This will remove all items from the cache (because only some records in the cache may have been impacted by the proc)
          CacheExpiry.ExpireProcessRelatedCache()
          If connProc IsNot Nothing Then connProc.CloseConn()
          connProc.Dispose()
        End Try

        Return procResult

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try

    End Function

#End Region

#Region " Private Methods "

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      Me._infoMessage.AppendLine(e.Message)
    End Sub

#End Region

  End Class
End Namespace
