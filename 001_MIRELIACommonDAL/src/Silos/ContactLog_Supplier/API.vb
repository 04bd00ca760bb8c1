Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers.APSV

Namespace Silos.ContactLog_Supplier
Public Class API

	Private ReadOnly _appDbCredentials As AppDBCredentials

	Public Sub New(appDbCredentials As AppDBCredentials)
		_appDbCredentials = appDbCredentials
	End Sub

	Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
	Friend Property CacheName As String = "ContactLog_Supplier"

	''' <summary>
	''' True only when exactly one cached item has this id; none or duplicates both give False.
	''' </summary>
	Default ReadOnly Property CacheExists(id As Long) As Boolean
		Get
			Dim itemCount As Integer = (From item In CacheItemList
																	Where item.CacheItemID = id).Count
			Return itemCount = 1
		End Get
	End Property

	''' <summary>
	''' Creates a new ContactLog record given the specified values.
	''' </summary>
	''' <param name="ActionByUID">The UID of the User who is actioning the log entry.</param>
	''' <param name="ActionDate">The date this entry is due to be actioned.</param>
	''' <param name="ActionPriorityID">The priority of this entry.</param>
	''' <param name="CompletedByUID">For completed entries, the UID of the User who completed the entry.</param>
	''' <param name="CompletedDateTime">For completed entries, the DateTime the entry was completed.</param>
	''' <param name="ContactID">The ID of the supplier contact involved in the call.</param>
	''' <param name="Notes">Detailed notes of the call.</param>
	''' <param name="Subject">The subject of the call.</param>
	''' <param name="SupplierID">The ID of the Supplier being contacted</param>
	Function Save(ByVal ActionByUID As Integer?, ByVal ActionDate As Date?, ByVal ActionPriorityID As Integer?, ByVal CompletedByUID As Integer?, ByVal CompletedDateTime As Date?, ByVal ContactID As Integer?, ByVal ContactLogID As Integer?, ByVal Notes As String, ByVal Subject As String, ByVal SupplierID As Integer?) As ProcResult

		Dim ParameterList As List(Of SqlParameter) = New List(Of SqlParameter)
		Dim webUserName As String = Nothing

		LastActivityDateTime = DateTime.Now

		Try

			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ActionByUID", SqlDbType.Int, ParameterDirection.Input, ActionByUID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ActionDate", SqlDbType.Date, ParameterDirection.Input, ActionDate))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ActionPriorityID", SqlDbType.Int, ParameterDirection.Input, ActionPriorityID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("CompletedByUID", SqlDbType.Int, ParameterDirection.Input, CompletedByUID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("CompletedDateTime", SqlDbType.DateTime, ParameterDirection.Input, CompletedDateTime))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("ContactLogID", SqlDbType.Int, ParameterDirection.InputOutput, ContactLogID))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("Notes", SqlDbType.VarChar, ParameterDirection.Input, Notes))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("Subject", SqlDbType.VarChar, ParameterDirection.Input, Subject))
			ParameterList.Add(Helpers.ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))

			Dim procResult As New ProcResult With {
				.ProcName = "usp_SaveContactLog_Supplier",
				.RootName = "ContactLog_Supplier",
				.Parameters = ParameterList,
				.ProcType = DAL.Constants.Enums.ProcType.SAVE
			}

			ShowDALHourGlass?.Invoke

			Using c As New Connection

				' Start ticks shared by every Finalise call below, whichever path ends the save.
				Dim startTicks As Long = DateTime.Now.Ticks

				' Every failure in this block is recorded on procResult through Finalise instead of being
				' thrown. The Finally clears the related caches and closes the connection whether
				' the save succeeded or not.
				Try
					'' Open a connection
					If Not c.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(c.ConnectionError)
					'' Run proc
					Dim cmd As New SqlCommand With {
						.Connection = c.Conn,
						.CommandType = CommandType.StoredProcedure,
						.CommandTimeout = APSV.DataLayer.GetQueryTimeout(15515),
						.CommandText = procResult.ProcName
					}

					' These are the same SqlParameter objects held in procResult.Parameters, so they
					' receive the output value. Once they are in cmd's collection they cannot be
					' added to another command.
					cmd.Parameters.AddRange(ParameterList.ToArray)

					cmd.ExecuteNonQuery()

					'' Get the output values...
					If cmd.Parameters("@ContactLogID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ContactLogID")
					' A DBNull output is turned into an exception above and reported through procResult, so
					' ReturnValue is set only when the procedure supplied an ID.
					procResult.ReturnValue = DirectCast(cmd.Parameters("@ContactLogID").Value, Integer?)

					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					'' DB error
					''	 Do not log to the Error table because a DB error will only repeat itself........
					procResult.Finalise(webUserName, startTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					'' General error
					procResult.Finalise(webUserName, startTicks, Nothing, ex, Nothing, False)
				Finally
					'' *********************************************************************************
					CacheExpiry.ExpireSaveRelatedCache()
					'' *********************************************************************************
					If c IsNot Nothing Then
						c.CloseConn()
					End If
				End Try
			End Using
			' Failures inside the connection block come back only through procResult. Exceptions raised
			' while building the parameters propagate to the caller.
			Return procResult

		Finally
			' Runs even when parameter building throws, so the hourglass shown above is always
			' hidden.
			HideDALHourGlass?.Invoke
		End Try

	End Function


End Class
End Namespace
