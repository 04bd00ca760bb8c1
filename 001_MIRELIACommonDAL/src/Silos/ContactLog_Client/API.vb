Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers.APSV

Namespace Silos.ContactLog_Client
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ContactLog_Client"

	''' <summary>
	''' Creates or updates a client's ContactLog record given the specified values; a Nothing
	''' ContactLogID adds one, and the procedure hands the saved ID back in ReturnValue.
	''' </summary>
	''' <param name="ActionByUID">The UID of the User who is actioning the log entry.</param>
	''' <param name="ActionDate">The date this entry is due to be actioned.</param>
	''' <param name="ActionPriorityID">The priority of this entry.</param>
	''' <param name="ClientID">The ID of the Client being contacted</param>
	''' <param name="CompletedByUID">For completed entries, the UID of the User who completed the entry.</param>
	''' <param name="CompletedDateTime">For completed entries, the DateTime the entry was completed.</param>
	''' <param name="ContactID">The ID of the client contact involved in the call.</param>
	''' <param name="Notes">Detailed notes of the call.</param>
	''' <param name="Subject">The subject of the call.</param>
	Function Save(ByVal ActionByUID As Integer?, ByVal ActionDate As Date?, ByVal ActionPriorityID As Integer?, ByVal ClientID As Integer?, ByVal CompletedByUID As Integer?, ByVal CompletedDateTime As Date?, ByVal ContactID As Integer?, ByVal ContactLogID As Integer?, ByVal Notes As String, ByVal Subject As String) As ProcResult

		Dim ParameterList As List(Of SqlParameter) = New List(Of SqlParameter)
		Dim webUserName As String = Nothing

		LastActivityDateTime = DateTime.Now

		Try

			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ActionByUID", SqlDbType.Int, ParameterDirection.Input, ActionByUID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ActionDate", SqlDbType.Date, ParameterDirection.Input, ActionDate))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ActionPriorityID", SqlDbType.Int, ParameterDirection.Input, ActionPriorityID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("CompletedByUID", SqlDbType.Int, ParameterDirection.Input, CompletedByUID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("CompletedDateTime", SqlDbType.DateTime, ParameterDirection.Input, CompletedDateTime))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ContactLogID", SqlDbType.Int, ParameterDirection.InputOutput, ContactLogID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("Subject", SqlDbType.VarChar, ParameterDirection.Input, Subject))

			Dim procResult As New ProcResult With {
				.ProcName = "usp_SaveContactLog_Client",
				.RootName = "ContactLog_Client",
				.Parameters = ParameterList,
				.ProcType = DAL.Constants.Enums.ProcType.SAVE
			}

			ShowDALHourGlass?.Invoke

			Using c As New Connection

				Dim startTicks As Long = DateTime.Now.Ticks

				' Every failure in this block is recorded on procResult through Finalise instead of being
				' thrown. The Finally clears the related caches and closes the connection whether
				' the save succeeded or not.
				Try
					If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)
					Dim cmd As New SqlCommand With {
						.Connection = c.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = APSV.DataLayer.GetQueryTimeout(15514),
						.CommandText = procResult.ProcName
					}

					cmd.Parameters.AddRange(ParameterList.ToArray)

					cmd.ExecuteNonQuery()

					If cmd.Parameters("@ContactLogID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ContactLogID")
					procResult.ReturnValue = DirectCast(cmd.Parameters("@ContactLogID").Value, Integer?)

					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					CacheExpiry.ExpireSaveRelatedCache()
					If c IsNot Nothing Then
						c.CloseConn()
					End If
				End Try
			End Using
			Return procResult

		Finally
			HideDALHourGlass?.Invoke
		End Try

	End Function

End Class
End Namespace
