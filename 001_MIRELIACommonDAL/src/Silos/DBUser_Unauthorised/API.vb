' Runs the stored procedure that processes an unauthorised database user and wraps the outcome in
' a ProcResult. Execute sends an optional user ID in and reads it back. It collects server info
' messages through Proc_InfoMessage. On every outcome it clears the related caches through
' CacheExpiry and closes its own connection.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.Helpers

Namespace Silos.DBUser_Unauthorised

Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Rebuilt at the start of each Execute call and filled by Proc_InfoMessage while the procedure
    ''' runs.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

    Friend Property CacheName As String = "DBUser_Unauthorised"

    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has the ID. No match, or a duplicate such as
            ' two items with ID 5 (a count of 2), returns False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional DBUserID As Integer? = Nothing) As ProcResult

        Dim Params As New List(Of Data.SqlClient.SqlParameter)
        Dim webUserName As String = Nothing

        APSV.LastActivityDateTime = DateTime.Now

        Try

            'build parameters...
            Params.Add(Helpers.ParameterHelper.CreateParameter("DBUserID", Data.SqlDbType.Int, Data.ParameterDirection.InputOutput, DBUserID))

            Dim pr As New ProcResult With {.ProcName = "usp_Permissions_ProcessDBUser_Unauthorised", .RootName = "DBUser_Unauthorised", .Parameters = Params, .ProcType = ProcType.PROCESS}

            APSV.ShowDALHourGlass?.Invoke

            Dim cn As New Connection
            Dim sc As New Data.SqlClient.SqlCommand
            Dim msTicks As Long = Date.Now.Ticks

            _infoMessage = New Text.StringBuilder
            Try

                ' A failed open throws with the connection's error text, and the general Catch
                ' passes that to Finalise.
                If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                    Throw New Exception(cn.ConnectionError)
                End If

                sc.Connection = cn.Conn
                sc.CommandType = CommandType.StoredProcedure
                sc.CommandTimeout = MIRELIA.Common.Helpers.APSV.DataLayer.GetQueryTimeout(21147)
                sc.CommandText = pr.ProcName

                sc.Parameters.AddRange(Params.ToArray)

                ' Attached before execution, so messages raised while the procedure runs are
                ' captured.
                AddHandler sc.Connection.InfoMessage, AddressOf Proc_InfoMessage
                sc.ExecuteNonQuery()

                ' A database null becomes Nothing. ReturnValue stays unset when an exception skips
                ' this step.
                If sc.Parameters("@DBUserID").Value Is DBNull.Value Then
                    pr.ReturnValue = Nothing
                Else
                    pr.ReturnValue = CType(sc.Parameters("@DBUserID").Value, Integer?)
                End If

                pr.Finalise(webUserName, msTicks)

            Catch ex As Data.SqlClient.SqlException
                pr.Finalise(webUserName, msTicks, Nothing, Nothing, ex)
            Catch ex As Exception
                pr.Finalise(webUserName, msTicks, Nothing, ex)
            Finally
                pr.Information = _infoMessage
                ' Connection is still Nothing when the open failed before it was assigned.
                If sc.Connection IsNot Nothing Then
                    RemoveHandler sc.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If
                CacheExpiry.ExpireProcessRelatedCache
                If cn IsNot Nothing Then
                    cn.CloseConn
                End If
                cn.Dispose
            End Try

            Return pr

        Finally
            ' Runs on every exit, including exceptions thrown before the inner Try.
            APSV.HideDALHourGlass?.Invoke
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As Data.SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class

End Namespace
