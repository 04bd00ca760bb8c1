' Runs the usp_ProcessPMAction_Update stored procedure once per Execute call and reports the
' outcome in a ProcResult instead of throwing. Execute packs its arguments into SQL parameters,
' opens a connection, and runs the command with no result set. It collects the server's
' informational messages into a per-instance builder through Proc_InfoMessage and reads the
' PMActionID output back as the return value. It then clears the caches of objects that depend on
' this data, whether or not the call succeeded. The hourglass callbacks bracket the whole call.
Imports Newtonsoft.Json
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.PMAction_Update

  Public Class API
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "PMAction_Update"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; if two items share the ID, the result is
    ''' false.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Dim CacheCount = (From item In CacheItemList
                Where item.CacheItemID = id).Count
        Return (CacheCount = 1)
      End Get
    End Property

    ''' <summary>
    ''' Recreated at the start of each Execute call and filled by Proc_InfoMessage while the command
    ''' runs; it is attached to the result in the Finally block.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder

    Public Sub New(ByVal appDbCredentials As DAL.Framework.AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' The Boolean arguments default to Nothing, which Visual Basic turns into False, so an omitted
    ''' flag is sent as 0, not as null.
    ''' </summary>
    Public Function Execute(Optional ByVal CheckAdjustActionTypeID As Integer? = Nothing,
                            Optional ByVal CleanActionTypeID As Integer? = Nothing,
                            Optional ByVal FurtherActionTypeID As Integer? = Nothing,
                            Optional ByVal IsCheckAdjust As Boolean = Nothing,
                            Optional ByVal IsClean As Boolean = Nothing,
                            Optional ByVal IsReplace As Boolean = Nothing,
                            Optional ByVal JobID As Integer? = Nothing,
                            Optional ByVal Notes As String = Nothing,
                            Optional ByVal PMActionID As Integer? = Nothing,
                            Optional ByVal ReplaceActionTypeID As Integer? = Nothing) As ProcResult
      Dim params = New List(Of SqlParameter)

      Dim webUserName As String = Nothing

      'Track last activity date
      APSV.LastActivityDateTime = DateTime.Now

      Try
        params.Add(ParameterHelper.CreateParameter("CheckAdjustActionTypeID", SqlDbType.Int, ParameterDirection.Input, CheckAdjustActionTypeID))
        params.Add(ParameterHelper.CreateParameter("CleanActionTypeID", SqlDbType.Int, ParameterDirection.Input, CleanActionTypeID))
        params.Add(ParameterHelper.CreateParameter("FurtherActionTypeID", SqlDbType.Int, ParameterDirection.Input, FurtherActionTypeID))
        params.Add(ParameterHelper.CreateParameter("IsCheckAdjust", SqlDbType.Bit, ParameterDirection.Input, IsCheckAdjust))
        params.Add(ParameterHelper.CreateParameter("IsClean", SqlDbType.Bit, ParameterDirection.Input, IsClean))
        params.Add(ParameterHelper.CreateParameter("IsReplace", SqlDbType.Bit, ParameterDirection.Input, IsReplace))
        params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
        params.Add(ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
        ' The only InputOutput parameter. After execution it is read back under the name
        ' "@PMActionID" and becomes the result's ReturnValue.
        params.Add(ParameterHelper.CreateParameter("PMActionID", SqlDbType.Int, ParameterDirection.InputOutput, PMActionID))
        params.Add(ParameterHelper.CreateParameter("ReplaceActionTypeID", SqlDbType.Int, ParameterDirection.Input, ReplaceActionTypeID))

        Dim res As New Framework.ProcResult With {.ProcName = "usp_ProcessPMAction_Update",
                                                  .RootName = "PMAction_Update",
                                                  .Parameters = params,
                                                  .ProcType = Enums.ProcType.PROCESS}

        ' Shown before connecting. The outer Finally hides it again on every path, including a
        ' failed connection.
        APSV.ShowDALHourGlass?.Invoke()

        Dim cn As New Connection
        Dim cmd As New SqlCommand
        Dim tsql = DateTime.Now.Ticks

        ' A fresh builder per call keeps messages from earlier runs out of this result.
        _infoMessage = New Text.StringBuilder
        Try
          ' A failed open throws with the connection error text. The general Catch below turns
          ' that into a finalised result, so callers get a ProcResult rather than an exception.
          If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
            Throw New Exception(cn.ConnectionError)
          Else
            cmd.Connection = cn.Conn
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2335)
            cmd.CommandText = res.ProcName
            cmd.Parameters.AddRange(params.ToArray)

            ' Attached before ExecuteNonQuery so that informational messages raised by the
            ' procedure during the run are captured.
            AddHandler cmd.Connection.InfoMessage, New SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)
            cmd.ExecuteNonQuery()

            'Retrieve return value (if any)
            If cmd.Parameters("@PMActionID").Value Is DBNull.Value Then
              res.ReturnValue = Nothing
            Else
              ' DBNull is checked first because CType of DBNull.Value to Integer? throws an
              ' InvalidCastException.
              res.ReturnValue = CType(cmd.Parameters("@PMActionID").Value, Integer?)
            End If

          End If
          ' On success no exception is passed. A SqlException is passed in the fifth argument and
          ' any other exception in the fourth, so Finalise can tell the two kinds apart.
          res.Finalise(webUserName, tsql, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlException
          res.Finalise(webUserName, tsql, Nothing, Nothing, sqlEx, False)

        Catch ex As Exception
          res.Finalise(webUserName, tsql, Nothing, ex, Nothing, False)

        Finally
          ' Set in Finally so that messages gathered before a failure still reach the caller.
          res.Information = _infoMessage
          ' cmd.Connection is set only when the open succeeds, so without this check the handler
          ' removal would throw on a failed connection.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          'Expire the relevant cache
          CacheExpiry.ExpireProcessRelatedCache()

          If cn IsNot Nothing Then cn.CloseConn()
          cn.Dispose()
        End Try

        ' Returning from inside the outer Try still runs its Finally, which hides the hourglass.
        Return res

      Finally
        APSV.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
      ' Each server message goes on its own line, in the order the messages arrive.
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
