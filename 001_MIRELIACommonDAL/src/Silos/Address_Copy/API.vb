Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text
Imports MIRELIA.Common.Helpers

Namespace Silos.Address_Copy

    ''' <summary>
    ''' Runs usp_ProcessAddress_Copy and returns the server's informational messages with the
    ''' result.
    ''' </summary>
    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ' Info Message Handling
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "Address_Copy"

        Default ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' This is True only when exactly one item has the ID.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Returns a ProcResult whose Information holds the messages the procedure sent while it
        ''' ran.
        ''' </summary>
        Public Function Execute(
                                Optional ByVal AddressID? As Integer = Nothing) As ProcResult

            ' Define the Parameters for the Process
            Dim params As New List(Of SqlParameter)
            Dim webUserName As String = Nothing

            ' Set the datetime when this process was last used
            APSV.LastActivityDateTime = Date.Now

            Try

                params.Add(ParameterHelper.CreateParameter("AddressID", SqlDbType.Int, , AddressID))
                Dim procResult As New ProcResult With {
                    .ProcName = "usp_ProcessAddress_Copy",
                    .RootName = "Address_Copy",
                    .Parameters = params,
                    .ProcType = Enums.ProcType.PROCESS
                }

                ' Create the SQL Connection
                APSV.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                ' The command is created before the Try so Finally can inspect its Connection,
                ' which stays Nothing if opening failed.
                Dim objCmd As New SqlCommand
                Dim start As Long = Date.Now.Ticks

                Try

                    _infoMessage = New StringBuilder
                    ' Open the connection
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    ' Define the Command and Parameters
                    objCmd.Connection = conn.Conn
                    objCmd.CommandType = CommandType.StoredProcedure
                    objCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(20279)
                    objCmd.CommandText = procResult.ProcName
                    objCmd.Parameters.AddRange(params.ToArray)

                    ' Run the Command
                    ' The handler goes on before ExecuteNonQuery so messages raised during the run
                    ' are captured. _infoMessage is an instance field, so calls on the same
                    ' instance share it.
                    AddHandler objCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    objCmd.ExecuteNonQuery()

                    ' No ERROR - so return a new updated value (if we were using one) or mark as complete
                    procResult.Finalise(webUserName, start)

                Catch ex As SqlException
                    procResult.Finalise(webUserName, start, ,, ex)
                Catch ex As Exception
                    procResult.Finalise(webUserName, start,, ex)
                Finally
                    ' On an error raised by the procedure, this holds the messages captured up to
                    ' that point.
                    procResult.Information = _infoMessage
                    ' The handler is removed before the connection is closed and disposed.
                    If objCmd.Connection IsNot Nothing Then RemoveHandler objCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Related caches are cleared whether or not the procedure succeeded.
                    CacheExpiry.ExpireProcessRelatedCache()
                    conn?.CloseConn()
                    conn.Dispose()
                End Try

                Return procResult

            Finally
                APSV.HideDALHourGlass?.Invoke()
            End Try

        End Function

        ''' <summary>
        ''' Appends one line per message, in the order the server sent them.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
