' Opens and uses one application's SQL Server connection. OpenConn connects, reads the server
' edition and, for any database other than master, loads per-procedure settings and the live
' flags. The settings feed the timeout, cache-expiry and row-limit lookups below, which fall back
' to defaults when a procedure has no setting. ExecuteSqlCommand runs a non-query on the shared
' connection and gathers server info messages into the instance buffer. It returns timing and any
' exception in a ProcResult, then closes the connection.
Imports System.Data.SqlClient
Imports System.Text
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Silos
Imports MIRELIA.Common.Helpers
Imports APSV = MIRELIA.Common.Helpers.APSV

Partial Public Class AppDBService
    Public Property DBConnection As New Framework.Connection
    Public Property APPNAMESPACE As String
    Public Property IsAzure As Boolean
    Public Property IsLiveDatabase As Boolean
    Public Property IsLiveServer As Boolean

    ''' <summary>
    ''' Credentials and IsAzure stay unset here. OpenConn sets IsAzure from the server later.
    ''' </summary>
    Public Sub New()
        APPNAMESPACE = APSV.AppNamespace
    End Sub

    ''' <summary>
    ''' The IsAzure copied from the credentials is overwritten once OpenConn reads the server
    ''' edition.
    ''' </summary>
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        DBConnection.AppDbCredentials = appDbCredentials
        APPNAMESPACE = appDbCredentials.APPNAMESPACE
        IsAzure = appDbCredentials.IsAzure
    End Sub

    Public Function OpenConn(dbServer As String,
                             dbName As String,
                             dbUser As String,
                             dbUserPassword As String) As Boolean
        If Not DBConnection.OpenConn(dbServer, dbName, dbUser, dbUserPassword) Then
            Return False
        End If


        ' If this query fails or returns no rows, ConnectionError is set and False is returned,
        ' even though DBConnection.OpenConn already succeeded.
        With ExecuteSqlSelect("SELECT CONVERT(VARCHAR(MAX), SERVERPROPERTY('edition')) AS ServerEdition", Nothing)
            If Not .Success Then
                DBConnection.ConnectionError = .UserErrorMessage(Nothing)
                Return False
            End If
            If .IsEmpty Then
                DBConnection.ConnectionError = .EmptyDataErrorMessage
                Return False
            End If

            ' IsAzure is True only when the trimmed edition text is exactly "SQL Azure".
            IsAzure = (.Data.Rows(0).Field(Of String)("ServerEdition").Trim = "SQL Azure")
        End With

        ' Connecting to master skips both loads, so the procedure settings and live flags keep
        ' their earlier values.
        If dbName <> "master" Then
            ' Loaded only while still Nothing, so later opens reuse the first successful load.
            If _dbProcDataData Is Nothing Then
                With DBProcData.Get(Nothing)
                    If Not .Success Then
                        DBConnection.ConnectionError = .UserErrorMessage(Nothing)
                        Return False
                    End If
                    If .IsEmpty Then
                        DBConnection.ConnectionError = .EmptyDataErrorMessage
                        Return False
                    End If
                    _dbProcDataData = .Data
                End With
            End If

            ' _isInitialised is set only after both flags are read. A failed read leaves it False,
            ' so the next open retries.
            If Not _isInitialised Then
                With Config.Get(Nothing)
                    If Not .Success Then
                        DBConnection.ConnectionError = .UserErrorMessage(Nothing)
                        Return False
                    End If

                    ' Zero rows, or more than one, is treated as an error.
                    If Not .IsSingleRow Then
                        DBConnection.ConnectionError = .SingleRowDataErrorMessage
                        Return False
                    End If

                    IsLiveDatabase = .Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISLIVEDATABASE)
                    IsLiveServer = .Data.Rows(0).Field(Of Boolean)(Silos.Config.Fields.ISLIVESERVER)
                End With

                _isInitialised = True
            End If
        End If

        Return True
    End Function

    Public Sub CloseConn()
        DBConnection.CloseConn()
    End Sub

    Friend Function GetQueryTimeout(ProcID As Integer) As Integer
        Dim ret As Integer = 30 '30 seconds

        ' The procedure that loads the settings table gets the default, because its own settings
        ' come from that table.
        If ProcID = Constants.DBProcData.usp_System_GetDBProcData Then
            Return ret
        End If

        ' The first row whose PROCID matches is used. With no match, row is Nothing and val
        ' becomes Nothing, so the result is 30. A null QUERYTIMEOUT also gives 30.
        Dim row As DataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
        Dim val = row?.Field(Of Integer?)(Silos.DBProcData.Fields.QUERYTIMEOUT)
        Return If(val, ret)
    End Function

    Friend Function GetCacheExpiryMins(ProcID As Integer) As Integer
        ' The default is 900 minutes, used when no row matches or CACHEEXPIRYMINS is null.
        Dim ret As Integer = 900

        If ProcID = Constants.DBProcData.usp_System_GetDBProcData Then
            Return ret
        End If

        Dim row As DataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
        Dim val = row?.Field(Of Integer?)(Silos.DBProcData.Fields.CACHEEXPIRYMINS)
        Return If(val, ret)
    End Function

    Friend Function GetMaxRows(ProcID As Integer) As Integer?
        ' Nothing is returned for usp_System_GetDBProcData, when no row matches, or when MAXROWS is null.
        Dim ret As Integer? = Nothing

        If ProcID = Constants.DBProcData.usp_System_GetDBProcData Then
            Return ret
        End If

        Dim row As DataRow = GeneralHelpers.SafeRows(GeneralHelpers.Filter(_dbProcDataData, Silos.DBProcData.Fields.PROCID, ProcID), 0)
        Dim val = row?.Field(Of Integer?)(Silos.DBProcData.Fields.MAXROWS)
        Return If(val, ret)
    End Function

    Public Property InfoMessage As StringBuilder = New StringBuilder("")

    ''' <summary>
    ''' Appends each server info message to InfoMessage, except the warning raised when an object is
    ''' renamed.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object,
                                 e As SqlInfoMessageEventArgs)

        ' Extra message generated when DB object name is changed.
        If e.Message = "Caution: Changing any part of an object name could break scripts and stored procedures." Then
            Exit Sub
        End If

        InfoMessage.AppendLine(e.Message)
    End Sub

    Public Function ExecuteSqlCommand(sql As String,
                                      Optional timeout As Integer? = Nothing,
                                      Optional isHideParameterText As Boolean = False) As Framework.ProcResult

        Dim start As Long = Date.Now.Ticks

        Dim Command = DBConnection.Conn.CreateCommand()
        Command.CommandText = sql

        Dim myProcResult As New ProcResult With {
            .CommandText = sql,
            .IsHideParameterText = isHideParameterText
        }

        ' The buffer is cleared before each command, so the result holds only this command's
        ' messages.
        InfoMessage.Clear()
        AddHandler Command.Connection.InfoMessage, AddressOf Proc_InfoMessage

        If timeout.HasValue Then
            Command.CommandTimeout = timeout.Value
        End If

        Try
            Command.ExecuteNonQuery()
            ' Finalise gets the start ticks. A SqlException and any other exception go into
            ' different argument positions.
            myProcResult.Finalise(Nothing, start, Nothing, Nothing, Nothing, False)

        Catch sqlEx As SqlException
            myProcResult.Finalise(Nothing, start, Nothing, Nothing, sqlEx, False)

        Catch ex As System.Exception
            myProcResult.Finalise(Nothing, start, Nothing, ex, Nothing, False)

        Finally
            ' A copy is stored so the next command's Clear does not empty this result's messages.
            myProcResult.Information = New StringBuilder(InfoMessage.ToString())

            ' The handler is removed so that reusing the connection does not attach it twice.
            ' Close shuts the command's connection, and OpenConn must run again before the next
            ' command.
            If Not Command.Connection Is Nothing Then
                RemoveHandler Command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                Command.Connection.Close()
            End If
            Command.Connection = Nothing
            Command = Nothing
        End Try

        Return myProcResult
    End Function
End Class
