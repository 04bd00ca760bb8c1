' Saves a password for a database user through a stored procedure and returns a ProcResult
' describing the outcome. Save builds the parameters, opens a connection from the credentials held
' since construction, executes, reads the user id back, and records success or the caught
' exception through Finalise. Whatever happens, the related caches are then cleared and the
' hourglass is hidden.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUserPassword
Public Class API
 Private ReadOnly _appDbCredentials As AppDBCredentials
 Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of CacheItem)
 Friend Property CacheName As String = "DBUserPassword"
 Public ReadOnly Property CacheExists(id As Long) As Boolean
  Get
   ' True only when exactly one cached item carries the id; no match, or two or more, gives False.
   Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
  End Get
 End Property

#Region "Save"
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

 Public Function Save(DBUserID? As Integer, UserPassword As String, WebUID? As Integer) As ProcResult
   Dim parameters As New List(Of SqlClient.SqlParameter)
   Dim webUserName As String = Nothing
   Common.Helpers.APSV.LastActivityDateTime = Date.Now
   Try
     ' InputOutput so the procedure can write the user id back; it is read after execution.
     parameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.InputOutput, DBUserID))
     parameters.Add(ParameterHelper.CreateParameter("UserPassword", SqlDbType.VarChar, ParameterDirection.Input, UserPassword))
     parameters.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))
   Dim result = New ProcResult() With {.ProcName = "usp_Permissions_SaveDBUserPassword",
                                       .RootName = "DBUserPassword",
                                       .IsHideParameterText = True,
                                       .Parameters = parameters,
                                       .ProcType = Constants.Enums.ProcType.SAVE
                                      }
   Common.Helpers.APSV.ShowDALHourGlass?.Invoke()
   Dim dbc As New Connection
   Dim cmd As SqlClient.SqlCommand
   Dim startTicks As Long = Date.Now.Ticks
   Try
     ' A failed open becomes an exception so the general handler records it in the result instead
     ' of it reaching the caller.
     If Not dbc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(dbc.ConnectionError)
     cmd = New SqlClient.SqlCommand() With {
       .Connection = dbc.Conn,
       .CommandType = CommandType.StoredProcedure,
       .CommandTimeout = Common.Helpers.APSV.DataLayer.GetQueryTimeout(18209),
       .CommandText = result.ProcName
       }
     cmd.Parameters.AddRange(parameters.ToArray)
     cmd.ExecuteNonQuery()
     ' A missing id counts as failure: this exception is caught below and passed to Finalise.
     If cmd.Parameters("@DBUserID").Value Is DBNull.Value Then Throw New Exception("No value was returned for DBUserID")
     result.ReturnValue = DirectCast(cmd.Parameters("@DBUserID").Value, Integer?)
     result.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)
   Catch ex As SqlClient.SqlException
     ' SQL errors go in the fifth Finalise argument and other exceptions in the fourth.
     result.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
   Catch ex As Exception
     result.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
   Finally
     ' Runs even after a failure, so caches are cleared whether or not the save succeeded.
     CacheExpiry.ExpireSaveRelatedCache()
     dbc?.CloseConn()
     dbc.Dispose()
   End Try
   Return result
  Finally
   Common.Helpers.APSV.HideDALHourGlass?.Invoke()
  End Try
 End Function
#End Region

End Class
End Namespace
