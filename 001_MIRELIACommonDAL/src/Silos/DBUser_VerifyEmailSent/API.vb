' Runs one stored procedure with an optional user id and reports the outcome as a ProcResult
' rather than throwing. Execute opens a connection from the stored credentials, routes server info
' messages through Proc_InfoMessage into the shared _infoMessage builder, and passes the timing
' and any exception to Finalise. Its cleanup always expires process-related cache and closes the
' connection. The hourglass callbacks bracket the whole call, and the cache list and name back the
' id lookup in CacheExists.
Imports System.Collections.Concurrent
Imports System.Text
Imports System.Data.SqlClient
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.DBUser_VerifyEmailSent

Public Class API

#Region "Declarations"

   Private ReadOnly _appDbCredentials As AppDBCredentials
   Private _infoMessage As StringBuilder

#End Region

#Region "Properties"

   Friend Property CacheItemList() As BlockingCollection(Of CacheItem)
   Friend Property CacheName() As String

   Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
         ' True only when exactly one item has the id, so both no match and duplicate ids give
         ' False.
         Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
      End Get
   End Property

#End Region

#Region "Constructors"

   Public Sub New(appDbCredentials As AppDBCredentials)

      CacheItemList = New BlockingCollection(Of CacheItem)
      CacheName = "DBUser_VerifyEmailSent"
      _appDbCredentials = appDbCredentials

   End Sub

#End Region

#Region "Public Function"

   ''' <summary>
   ''' SQL and other errors are folded into the returned result, so callers check it instead of
   ''' catching.
   ''' </summary>
   Public Function Execute(Optional DBUserID As Integer? = Nothing) As ProcResult

      Dim csParams As New List(Of SqlParameter)
      Dim webUserName As String = Nothing

      APSV.LastActivityDateTime = DateTime.Now
      Try

#Region "Parameters"

         csParams.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

#End Region

#Region "Declare Process Return"

         Dim processResult As New ProcResult With
        {
           .ProcName = "usp_Permissions_ProcessDBUser_VerifyEmailSent",
           .RootName = "DBUser_VerifyEmailSent",
           .Parameters = csParams,
           .ProcType = Constants.Enums.ProcType.PROCESS
        }
#End Region

#Region "Show hour glass"

         APSV.ShowDALHourGlass?.Invoke()

#End Region

         Dim processConnection As New Framework.Connection
         Dim processCommand As New SqlCommand
         ' Captured before the connection opens, so the elapsed time given to Finalise includes
         ' opening.
         Dim processTicks As Long = DateTime.Now.Ticks
         _infoMessage = New StringBuilder
         Try

            If (Not processConnection.OpenConn(
               _appDbCredentials.Server,
               _appDbCredentials.Database,
               _appDbCredentials.UserName,
               _appDbCredentials.Password)) Then

               ' A failed open becomes an exception that the general Catch below turns into a
               ' failed result.
               Throw New Exception(processConnection.ConnectionError)

            End If
            processCommand.Connection = processConnection.Conn
            processCommand.CommandType = CommandType.StoredProcedure
            processCommand.CommandTimeout = APSV.DataLayer.GetQueryTimeout(21150)
            processCommand.CommandText = processResult.ProcName
            processCommand.Parameters.AddRange(csParams.ToArray)
            '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------'
            AddHandler processCommand.Connection.InfoMessage,
                       AddressOf Proc_InfoMessage
            ' The handler is attached first so that messages raised while the procedure runs are
            ' captured, and no result rows are read.
            processCommand.ExecuteNonQuery()
            processResult.Finalise(webUserName, processTicks)
            '-------------------------------------------------------------------------------------------------------------------------------------------------------------------------'
         Catch ex_sql As System.Data.SqlClient.SqlException

            ' SqlException is caught before the general case and goes in its own argument
            ' position, letting Finalise tell SQL errors from other failures.
            processResult.Finalise(webUserName, processTicks, Nothing, Nothing, ex_sql)
            ' Returning here still runs both Finally blocks, so cleanup and hiding the hourglass
            ' happen on failure too.
            Return processResult

         Catch ex As System.Exception

            processResult.Finalise(webUserName, processTicks, Nothing, ex)
            Return processResult

         Finally
            ' The builder is renewed before the open, so this holds only this call's messages.
            processResult.Information = _infoMessage

            If (processCommand.Connection IsNot Nothing) Then
               ' Detaching stops the connection's event from keeping a reference to this instance.
               RemoveHandler processCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
            End If

            ' Runs on success and failure alike.
            CacheExpiry.ExpireProcessRelatedCache()

            If (processConnection IsNot Nothing) Then
               processConnection.CloseConn()
            End If
            processConnection.Dispose()
         End Try
         Return processResult
      Finally
#Region "Hide hour glass"

         ' The outer Finally hides the hourglass even when building the parameters fails.
         APSV.HideDALHourGlass?.Invoke()

#End Region
      End Try
   End Function

#End Region

#Region "Private Functions"

   ''' <summary>
   ''' An Event Handler to respond to an InfoMessage.
   ''' </summary>
   Private Sub Proc_InfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
      ' Each server message becomes its own line.
      _infoMessage.AppendLine(e.Message)

   End Sub

#End Region

End Class

End Namespace
