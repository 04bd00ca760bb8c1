' Runs the stored procedure usp_Permissions_ProcessDBUser_PasswordResetEmailSent for an optional
' user id and returns a ProcResult that describes the outcome. Execute opens a fresh connection on
' each call and attaches Proc_InfoMessage so server messages collect in _infoMessage. It then runs
' the procedure, and afterwards it stores those messages, expires process-related caches and
' closes the connection. Errors raised while opening the connection or running the procedure are
' recorded in the result rather than rethrown.
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.DTO.Helpers
Imports MIRELIA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text

Namespace Silos.DBUser_PasswordResetEmailSent
Public Class API
	Private ReadOnly _appDbCredentials As AppDBCredentials
	Private _infoMessage As StringBuilder

	Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "DBUser_PasswordResetEmailSent"
	Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
		Get
			' True only when exactly one cached item has this id; no match and a duplicate id both
			' give False.
			Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count = 1
		End Get
	End Property

	Public Sub New(ByVal appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Public Function Execute(Optional ByVal DBUserID As Integer? = Nothing) As ProcResult
		Dim parameters As New List(Of SqlParameter)
		Dim webUserName As String = Nothing

		APSV.LastActivityDateTime = Date.Now
		Try
			parameters.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))

			Dim procResult As New ProcResult With {
				.ProcName = "usp_Permissions_ProcessDBUser_PasswordResetEmailSent",
				.RootName = "DBUser_PasswordResetEmailSent",
				.Parameters = parameters,
				.ProcType = Enums.ProcType.PROCESS
			}

			APSV.ShowDALHourGlass?.Invoke()

			Dim connection As New Connection()
			Dim cmd As New SqlCommand()

			' The start time is taken before the connection opens, so the ticks passed to Finalise
			' include connection time.
			Dim ticks As Long = Date.Now.Ticks
			_infoMessage = New StringBuilder
			Try
				'Open Connection
				If connection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
					' An open failure becomes an exception so the general Catch below records it
					' in the result.
					Throw New Exception(connection.ConnectionError)
				End If
				cmd.Connection = connection.Conn
				cmd.CommandType = CommandType.StoredProcedure
				cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(18202)
				cmd.CommandText = procResult.ProcName
				cmd.Parameters.AddRange(parameters.ToArray)
				' Attached before ExecuteNonQuery so messages the server sends during the run are
				' captured.
				AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

				cmd.ExecuteNonQuery()
				procResult.Finalise(webUserName, ticks, Nothing, Nothing, Nothing, False)
			Catch sqlEx As SqlException
				' SqlException has to be caught ahead of Exception, which it derives from, so that
				' it lands in its own Finalise argument.
				procResult.Finalise(webUserName, ticks, Nothing, Nothing, sqlEx, False)
			Catch ex As Exception
				procResult.Finalise(webUserName, ticks, Nothing, ex, Nothing, False)
			Finally
				procResult.Information = _infoMessage
				If cmd.Connection IsNot Nothing Then
					RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
				End If
				' Runs after success and failure alike, so caches are expired even when the
				' procedure failed.
				CacheExpiry.ExpireProcessRelatedCache()
				'Close Connection
				If connection IsNot Nothing Then
					connection.CloseConn()
				End If
				connection.Dispose()
			End Try

			Return procResult
		Finally
			' The outer Finally hides the hourglass even when building the parameters throws
			' before the inner Try starts.
			APSV.HideDALHourGlass?.Invoke()
		End Try
	End Function

	Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
		_infoMessage.AppendLine(e.Message)
	End Sub

End Class
End Namespace
