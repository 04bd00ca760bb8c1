' Runs the machine control system merge-duplicate stored procedure and returns a ProcResult
' describing the outcome. Execute builds two parameters, opens a connection with the stored
' credentials, runs the procedure without a result set, and reads the first parameter back as the
' return value. Server info messages are collected through Proc_InfoMessage into a builder that is
' reset on each call and attached to the result. Failures while opening or executing are recorded
' through Finalise rather than thrown, and process-related cache is expired after each attempt.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.Helpers.APSV
Imports System.Collections.Concurrent

Namespace Silos.MachineControlSystem_MergeDuplicate

Public Class API

#Region "Variables"

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As Text.StringBuilder

#End Region

#Region "Properties"

  Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
  Friend Property CacheName As String = "MachineControlSystem_MergeDuplicate"

  ''' <summary>
  ''' Returns True if exactly one cache item has the given ID.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      ' Count = 1 means both a missing ID and an ID held by two or more items give False.
      Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region "Constructors"

  ''' <summary>
  ''' Returns an instance of for the MachineControlSystem_MergeDuplicate procedure.
  ''' </summary>
  ''' <param name="appDbCredentials">Required for authentication.</param>
  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region "Functions"
  ''' <summary>
  ''' Returns the result of executing the MachineControlSystem_MergeDuplicate proc. ReturnValues are captured within the ProcResult.
  ''' </summary>
  Public Function Execute(
                                                                      Optional ByVal MachineControlSystemID As Integer? = Nothing,
                                                                      Optional ByVal NewMachineControlSystemID As Integer? = Nothing
                                                                      ) As ProcResult

    Dim params As New List(Of SqlClient.SqlParameter)
    Dim r As ProcResult
    Dim webUserName As String = Nothing
    LastActivityDateTime = Date.Now

    Try

      ' InputOutput lets the procedure write back into this parameter, and its value after
      ' execution becomes the return value.
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineControlSystemID", SqlDbType.Int, ParameterDirection.InputOutput, MachineControlSystemID))
      params.Add(DAL.Helpers.ParameterHelper.CreateParameter("NewMachineControlSystemID", SqlDbType.Int, ParameterDirection.Input, NewMachineControlSystemID))

      r = New Framework.ProcResult With {
        .ProcName = "usp_ProcessMachineControlSystem_MergeDuplicate",
        .RootName = "MachineControlSystem_MergeDuplicate",
        .Parameters = params,
        .ProcType = Constants.Enums.ProcType.PROCESS
      }

      ShowDALHourGlass?.Invoke()

      Dim oConn As New Framework.Connection
      Dim cmd As New SqlClient.SqlCommand
      Dim started As Long = DateTime.Now.Ticks

      ' Reset for each call so the result carries only this call's messages.
      _infoMessage = New Text.StringBuilder
      Try

        If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(oConn.ConnectionError)
        End If

        cmd.Connection = oConn.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(10758)
        cmd.CommandText = r.ProcName
        cmd.Parameters.AddRange(params.ToArray)
        ' Attached before ExecuteNonQuery so messages raised during the call reach the builder,
        ' and detached again in Finally.
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()


        ' A NULL output gives Nothing; otherwise the boxed integer is cast to Integer?.
        If cmd.Parameters("@MachineControlSystemID").Value Is DBNull.Value Then
          r.ReturnValue = Nothing
        Else
          r.ReturnValue = DirectCast(cmd.Parameters("@MachineControlSystemID").Value, Integer?)
        End If

        ' The Catch branches below pass the SQL exception and the general exception in separate
        ' argument positions.
        r.Finalise(webUserName, started, Nothing, Nothing, Nothing, False)

      Catch ex As SqlClient.SqlException

        r.Finalise(webUserName, started, Nothing, Nothing, ex, False)

      Catch ex As Exception

        r.Finalise(webUserName, started, Nothing, ex, Nothing, False)

      Finally

        ' Runs on success and on failure, so the result carries whatever messages were gathered.
        r.Information = _infoMessage
        If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

        ' Expires process-related cache after every attempt, whether or not the procedure
        ' succeeded.
        CacheExpiry.ExpireProcessRelatedCache()

        If oConn IsNot Nothing Then oConn.CloseConn()
        oConn.Dispose()


      End Try

      Return r

    Finally
      ' Hides the hourglass even when building parameters or executing throws.
      HideDALHourGlass?.Invoke()
    End Try


  End Function
#End Region

#Region "Handlers"

  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
    ' Each server message is appended as its own line.
    _infoMessage.AppendLine(e.Message)
  End Sub

#End Region


End Class


End Namespace
