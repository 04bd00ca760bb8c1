' Runs the stored procedure usp_ProcessSalesOrder_Cancel for one sales order id and returns a
' ProcResult instead of throwing. It follows the same open, execute and finalise sequence as the
' other process silos. Server info messages are gathered through Proc_InfoMessage into a per-call
' buffer, and cache expiry and connection cleanup run in Finally on success and failure alike.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.SalesOrder_Cancel

    ''' <summary>
    ''' Holds credentials and a message buffer that Execute replaces on each call; CacheItemList is
    ''' exposed here but never filled by this class.
    ''' </summary>
    Public Class API

#Region "Private / Internal Variables"

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder

#End Region

#Region "Property Setters and Getters"

        Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "SalesOrder_Cancel"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only for exactly one matching CacheItemID, so duplicate ids or none at all
                ' both give False.
                Return (Me.CacheItemList.Where(Function(item) (item.CacheItemID = id)).Count() = 1)
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region "Procedure Functions"

        ''' <summary>
        ''' Omitting SalesOrderID passes Nothing to CreateParameter; exceptions from the open or the
        ''' procedure end up in the returned ProcResult.
        ''' </summary>
        Public Function Execute(Optional SalesOrderID As Integer? = Nothing
        ) As ProcResult

            Dim fn_return_value As ProcResult
            Dim sqlParameterList As New List(Of SqlParameter)()
            Dim webUserName As String = Nothing

            APSV.LastActivityDateTime = System.DateTime.Now

            Try

                sqlParameterList.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))

                fn_return_value = New ProcResult() With {
                    .ProcName = "usp_ProcessSalesOrder_Cancel",
                    .RootName = "SalesOrder_Cancel",
                    .Parameters = sqlParameterList,
                    .ProcType = Constants.Enums.ProcType.PROCESS
               }

                APSV.ShowDALHourGlass?.Invoke()

                Dim conn As Connection = New Connection()

                Dim cmd As SqlCommand = New SqlCommand()

                Dim start As Long = DateTime.Now.Ticks

                ' New per call and created before the open, so a failed open does not report an
                ' earlier call's messages.
                _infoMessage = New StringBuilder()
                Try

                    ' On a failed open, ConnectionError is thrown and recorded by the general
                    ' Catch, and cmd.Connection stays unassigned.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        Throw New Exception(conn.ConnectionError)

                    End If

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2318)
                    cmd.CommandText = fn_return_value.ProcName
                    cmd.Parameters.AddRange(sqlParameterList.ToArray())

                    ' Hooked between the open and the execute so the procedure's messages fill
                    ' this call's buffer.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    fn_return_value.Finalise(webUserName, start, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    ' Caught ahead of Exception so SQL errors take Finalise's separate
                    ' SqlException slot.
                    fn_return_value.Finalise(webUserName, start, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    fn_return_value.Finalise(webUserName, start, Nothing, ex, Nothing, False)

                Finally

                    ' Assigned in Finally, so even a failed call returns its (possibly empty)
                    ' message buffer.
                    fn_return_value.Information = _infoMessage

                    ' Skips removal when the open failed, since no connection was ever bound to
                    ' the command.
                    If cmd.Connection IsNot Nothing Then

                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    End If

                    ' Clears the caches after every attempt, including failed ones.
                    Call CacheExpiry.ExpireProcessRelatedCache()

                    If conn IsNot Nothing Then

                        conn.CloseConn()

                    End If

                    conn.Dispose()

                End Try

                Return fn_return_value

            Finally

                ' Hides the hourglass on every exit from Execute.
                APSV.HideDALHourGlass?.Invoke()

            End Try

        End Function

#End Region

#Region "Cache Functions"

        ''' <summary>
        ''' Adds each message as one line to the buffer of the current call.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class

End Namespace
