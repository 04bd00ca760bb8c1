' Runs ad hoc SQL on the connection from DBConnection.Conn and reports the outcome through result
' objects rather than by throwing. ExecuteSqlScript splits a script into batches, runs them in one
' transaction, collects server info messages through Proc_InfoMessage into the InfoMessage buffer,
' and closes the connection afterwards. ExecuteSqlSelect fills a DataTable and returns it in a
' CacheItem. Both take a tick count on entry and pass it to Finalise, which also receives a SQL
' exception in its fifth argument or any other exception in its fourth.
Imports Microsoft.VisualBasic
Imports Microsoft.SqlServer.Management
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports MIRELIA.Common.DAL.Framework
Imports Microsoft.SqlServer.Dac
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Partial Public Class AppDBService

#Region "Methods_SQL"

#Region "SQL General"

    ''' <summary>
    ''' The connection must already be open, because BeginTransaction runs before the Try. The
    ''' Finally closes it, so a caller must reopen it before another call that needs it open.
    ''' </summary>
    Public Function ExecuteSqlScript(sql As String, Optional timeout As Integer? = Nothing) As ProcResult
        Dim starttime As Long = Date.Now.Ticks
        Dim cmd As SqlCommand = DBConnection.Conn.CreateCommand
        Dim sqlTran As SqlTransaction = DBConnection.Conn.BeginTransaction
        Dim execResult As New ProcResult With {
            .CommandText = sql
            }
        InfoMessage.Clear()

        ' The handler is removed in the Finally block, so repeated calls do not stack duplicate
        ' handlers on the same connection.
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        If timeout.HasValue Then
            cmd.CommandTimeout = timeout.Value
        End If

        Try
            Dim separator As String = "(?m)^GO" & vbCrLf
            ' The trailing CRLF lets a final "GO" with no line break still match. For example,
            ' "SELECT 1" & vbCrLf & "GO" splits into "SELECT 1" & vbCrLf and "", so "GO" is never
            ' sent as SQL.
            sql &= vbCrLf
            ' Batches split on "GO" at the start of a line followed by CRLF, case-sensitive. All batches share one
            ' transaction, so any failure undoes the earlier ones too.
            For Each s As String In Regex.Split(sql, separator)
                ' Empty pieces are skipped; for example, a script whose last line is "GO" yields a
                ' trailing "" after the last separator.
                If Not s = "" Then
                    ' SqlCommand refuses to run on a connection with a pending local transaction
                    ' unless it is enlisted in that transaction.
                    cmd.Transaction = sqlTran
                    cmd.CommandText = s
                    cmd.ExecuteNonQuery()
                End If
            Next
            sqlTran.Commit()
            execResult.Finalise(Nothing, starttime, Nothing, Nothing, Nothing, False)
        Catch ex As SqlClient.SqlException
            Try
                ' A severe error can end the transaction on the server, leaving Connection as
                ' Nothing, so rollback is skipped. If Rollback itself throws, that error replaces
                ' the original one in the result.
                If sqlTran.Connection IsNot Nothing Then sqlTran.Rollback()
                execResult.Finalise(Nothing, starttime, Nothing, Nothing, ex, False)
            Catch ex1 As SqlClient.SqlException
                execResult.Finalise(Nothing, starttime, Nothing, Nothing, ex1, False)
            End Try
        Catch ex As Exception
            Try
                If sqlTran.Connection IsNot Nothing Then sqlTran.Rollback()
                execResult.Finalise(Nothing, starttime, Nothing, ex, Nothing, False)
            Catch ex1 As SqlClient.SqlException
                execResult.Finalise(Nothing, starttime, Nothing, Nothing, ex1, False)
            End Try
        Finally
            ' Info messages are copied into the result on both success and failure.
            execResult.Information = New Text.StringBuilder(InfoMessage.ToString())
            If cmd.Connection IsNot Nothing Then
                RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                cmd.Connection.Close()
            End If
        End Try

        Return execResult
    End Function

    ''' <summary>
    ''' There is no transaction here and the connection is not closed. SqlDataAdapter.Fill opens a
    ''' closed connection and closes it again, but leaves an open one open.
    ''' </summary>
    Public Function ExecuteSqlSelect(sql As String, Optional timeout As Integer? = Nothing) As CacheItem
        Dim starttime As Long = Date.Now.Ticks
        Dim sqlDA As New SqlDataAdapter
        Dim sqlDT As New DataTable
        Dim sqlCmd As SqlCommand = DBConnection.Conn.CreateCommand
        Dim execResult As New CacheItem With {
            .SelectCommand = sql
        }
        If timeout.HasValue Then
            sqlCmd.CommandTimeout = timeout.Value
        End If

        Try
            sqlCmd.CommandText = sql
            sqlDA.SelectCommand = sqlCmd
            ' BeginLoadData suspends notifications, index upkeep and constraint checks until
            ' EndLoadData, which speeds up the fill.
            sqlDT.BeginLoadData()
            sqlDA.Fill(sqlDT)
            sqlDT.EndLoadData()
            execResult.MasterData = sqlDT
            execResult.CacheItemID = Date.Now.Ticks

            execResult.Finalise(Nothing, starttime, Nothing, Nothing, Nothing, False)
        Catch ex As SqlClient.SqlException
            execResult.Finalise(Nothing, starttime, Nothing, Nothing, ex, False)
        Catch ex As Exception
            execResult.Finalise(Nothing, starttime, Nothing, ex, Nothing, False)
        Finally
            sqlDA.Dispose()
            sqlDT.Dispose()
        End Try

        Return execResult
    End Function

#End Region

#End Region

End Class
