' Runs the usp_ProcessSalesOrder_Requisition stored procedure for a sales order and reports the
' outcome as a ProcResult. Execute passes SalesOrderID as an input-output parameter and reads back
' the value the procedure writes. Proc_InfoMessage collects server info messages into the
' _infoMessage builder, which both methods share. Whether the call succeeds or fails, the Finally
' block attaches those messages, detaches the handler and clears related silo caches before
' closing the connection.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports System.Data.SqlClient
Imports System.Text

Namespace Silos.SalesOrder_Requisition
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Reset at the start of each Execute and filled by Proc_InfoMessage while the command runs.
    ''' </summary>
    Private _infoMessage As StringBuilder

#Region "Cache"

    'Determine if the key to look at the cache for already exists
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one held item has the ID.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    'Need to be in the API
    Friend Property CacheItemList As New Collections.Concurrent.BlockingCollection(Of MIRELIA.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "SalesOrder_Requisition"

#End Region


    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional SalesOrderID As Int32? = Nothing) As ProcResult
        Dim SQLParameters As New List(Of SqlParameter)
        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now
        Try

            SQLParameters.Add(ParameterHelper.CreateParameter("SalesOrderID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, SalesOrderID))
            Dim result As New ProcResult() With {
                    .ProcName = "usp_ProcessSalesOrder_Requisition",
                    .RootName = "SalesOrder_Requisition",
                    .Parameters = SQLParameters,
                    .ProcType = Constants.Enums.ProcType.PROCESS
                }
            APSV.ShowDALHourGlass?.Invoke()

            Dim conn As New MIRELIA.Common.DAL.Framework.Connection
            Dim cmd As New SqlCommand
            Dim start = Date.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                cmd.Connection = conn.Conn
                cmd.CommandType = Data.CommandType.StoredProcedure
                cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2316)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(SQLParameters.ToArray)
                ' The handler is attached only after the connection is open, so PRINT and
                ' low-severity messages raised by the procedure are collected in _infoMessage.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.ExecuteNonQuery()

                ' Relies on the helper naming the parameter @SalesOrderID. A NULL written back
                ' becomes Nothing, and any other value becomes the Int32? ReturnValue.
                If cmd.Parameters("@SalesOrderID").Value Is DBNull.Value Then
                    result.ReturnValue = Nothing
                Else
                    result.ReturnValue = CType(cmd.Parameters("@SalesOrderID").Value, Int32?)
                End If
                result.Finalise(webUserName, start)
            Catch eX As SqlException
                result.Finalise(webUserName, start, , , eX)
            Catch ex As Exception
                result.Finalise(webUserName, start, , ex)
            Finally
                result.Information = _infoMessage
                ' If opening failed, the command never got a connection or a handler, so this
                ' check avoids dereferencing Nothing.
                If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Runs even after a failed run, so cached reads of those silos are discarded in
                ' every case.
                MIRELIA.Common.DAL.Silos.SalesOrder_Requisition.CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try
            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, ByVal e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
