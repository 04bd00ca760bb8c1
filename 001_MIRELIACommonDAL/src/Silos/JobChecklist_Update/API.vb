' Runs a processing procedure for one job's checklist and returns its outcome along with any
' server info messages. Execute opens a connection, attaches Proc_InfoMessage to it, runs the
' procedure and finalises the result. The handler appends each message to a builder that is
' renewed on each call and copied to result.Information. Cleanup detaches the handler, expires
' related caches through CacheExpiry and closes the connection, whatever the outcome.
Imports MIRELIA.Common.DAL.Framework
Imports System.Text
Imports System.Collections.Concurrent
Imports MIRELIA.Common.Helpers

Namespace Silos.JobChecklist_Update
Public Class API

    ''' <summary>
    ''' Login details used to open a new connection on each Execute call.
    ''' </summary>
    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Collects the messages of the call in progress, and is replaced at the start of each Execute.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "JobChecklist_Update"

    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From c In CacheItemList
                    Where c.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' JobID is the procedure's only input. Nothing is read back except the messages and whether
    ''' the call succeeded.
    ''' </summary>
    Public Function Execute(Optional ByVal JobID As Integer? = Nothing) As ProcResult

        Dim result As ProcResult
        Dim params As New List(Of SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try


            params.Add(Helpers.ParameterHelper.CreateParameter("JobID", Data.SqlDbType.Int, Data.ParameterDirection.Input, JobID))

            result = New ProcResult With
                        {
                            .ProcName = "usp_ProcessJobChecklist_Update",
                            .RootName = "JobChecklist_Update",
                            .Parameters = params,
                            .ProcType = Constants.Enums.ProcType.PROCESS
                        }

            APSV.ShowDALHourGlass?.Invoke()

            Dim _conn As New Connection
            ' Created up front, so the Finally block can check its Connection even when opening
            ' fails.
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim ProcessRecordTimer As Long = DateTime.Now.Ticks

            _infoMessage = New StringBuilder
            Try

                If Not _conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(_conn.ConnectionError)
                End If

                sqlCmd.Connection = _conn.Conn
                sqlCmd.CommandType = Data.CommandType.StoredProcedure
                sqlCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2332)
                sqlCmd.CommandText = result.ProcName


                sqlCmd.Parameters.AddRange(params.ToArray)

                ' Info messages from the procedure, such as PRINT output, arrive on the connection
                ' while ExecuteNonQuery runs.
                AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                sqlCmd.ExecuteNonQuery()

                result.Finalise(webUserName, ProcessRecordTimer, Nothing, Nothing, Nothing, False)

            Catch sqlEx As SqlClient.SqlException
                result.Finalise(webUserName, ProcessRecordTimer, Nothing, Nothing, sqlEx, False)
            Catch ex As Exception
                result.Finalise(webUserName, ProcessRecordTimer, Nothing, ex, Nothing, False)
            Finally
                ' This is set on every path, and holds only this call's messages.
                result.Information = _infoMessage
                ' Connection stays Nothing when the open failed before it was assigned, and
                ' removing a handler needs a connection to remove it from.
                If sqlCmd.Connection IsNot Nothing Then RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                CacheExpiry.ExpireProcessRelatedCache()
                If _conn IsNot Nothing Then _conn.CloseConn()
                _conn.Dispose()
            End Try

            Return result
        Finally
            APSV.HideDALHourGlass?.Invoke()
        End Try

    End Function


    ''' <summary>
    ''' Appends each server message, on its own line, to the current call's builder.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)

        _infoMessage.AppendLine(e.Message)

    End Sub


End Class
End Namespace
