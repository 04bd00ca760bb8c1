' Runs the issue-report stored procedure for an engineer and job as a process call and returns a
' ProcResult with the outcome, the EngineerUID value the procedure hands back and any server
' messages. After the call, whether it succeeded or not, CacheExpiry empties the caches of the
' issue, job and timesheet APIs so that later reads query the database again. Execute itself puts
' nothing into its own cache list.
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports System.Data.Common

Namespace Silos.Job_IssueReport

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)

		Friend Property CacheName As String = "Job_IssueReport"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function Execute(
			 Optional EngineerUID As Integer? = Nothing,
			 Optional JobID As Integer? = Nothing) As ProcResult

			Dim Params As New List(Of SqlClient.SqlParameter)
			Dim webUserName As String = Nothing

			APSV.LastActivityDateTime = Now

			Try
				'' add parameters to procedure parameter list
				Params.Add(CreateParameter("EngineerUID", SqlDbType.Int, ParameterDirection.InputOutput, EngineerUID))
				' EngineerUID is sent as InputOutput so the procedure can write a value back,
				' while JobID is input only.
				Params.Add(CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))

				Dim result = New ProcResult With {
				   .ProcName = "usp_ProcessJob_IssueReport",
					.RootName = "Job_IssueReport",
				   .Parameters = Params,
					.ProcType = ProcType.PROCESS
				}

				APSV.ShowDALHourGlass?.Invoke()

				Dim conn As New Framework.Connection
				Dim cmd As New SqlClient.SqlCommand

				Dim AccessDateTime = Now.Ticks
				Dim infoMessage As New System.Text.StringBuilder
				' Appends each server message on its own line to the builder that later becomes
				' result.Information.
				Dim infoHandler As SqlClient.SqlInfoMessageEventHandler = Sub(s, e) infoMessage.AppendLine(e.Message)

				Try
					'' connect to db
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(conn.ConnectionError)
					End If

					'' execute proc
					cmd.Connection = conn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					' The timeout is read from the data layer on each call.
					cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2328)
					cmd.CommandText = result.ProcName
					cmd.Parameters.AddRange(Params.ToArray)

					'' subscribe to messages and execute
					' Attached before ExecuteNonQuery so low-severity and PRINT messages raised
					' during the call are collected.
					AddHandler cmd.Connection.InfoMessage, infoHandler
					' After the call, the @EngineerUID output is read back: DBNull becomes
					' Nothing, and any other value is unboxed into Integer?.
					cmd.ExecuteNonQuery()

					'' assign outputs
					If cmd.Parameters("@EngineerUID").Value Is DBNull.Value Then
						result.ReturnValue = Nothing
					Else
						result.ReturnValue = DirectCast(cmd.Parameters("@EngineerUID").Value, Integer?)
					End If

					result.Finalise(webUserName, AccessDateTime, Nothing, Nothing, Nothing, False)

				Catch ex As SqlClient.SqlException
					' A failure still reaches the Finally block, so messages are kept and caches
					' cleared either way.
					result.Finalise(webUserName, AccessDateTime, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(webUserName, AccessDateTime, Nothing, ex, Nothing, False)
				Finally
					'' persist messages
					result.Information = infoMessage
					' Unsubscribing stops this connection from appending to this result's builder
					' after Execute returns.
					If cmd.Connection IsNot Nothing Then
						RemoveHandler cmd.Connection.InfoMessage, infoHandler
					End If

					'' expire related cache
					CacheExpiry.ExpireProcessRelatedCache()

					'' close connection
					If conn IsNot Nothing Then
						conn.CloseConn()
					End If
					conn.Dispose()
				End Try

				'' return result
				Return result
			Finally
				' Runs on every exit, including when building the parameters fails before the
				' hourglass was shown.
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function
	End Class

	Public Class CacheExpiry

		''' <summary>
		''' Empties sixteen dependent caches, Job_FullDetails among them, so its next Get finds no
		''' entry and runs its procedure again; Execute calls this from its Finally block before
		''' closing the connection.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			APSV.DataLayer.Issue.CacheItemList.Clear()
			APSV.DataLayer.Issue_List.CacheItemList.Clear()
			APSV.DataLayer.Issue_SimpleList.CacheItemList.Clear()
			APSV.DataLayer.IssueAction.CacheItemList.Clear()
			APSV.DataLayer.IssueAction_List.CacheItemList.Clear()
			APSV.DataLayer.Job.CacheItemList.Clear()
			APSV.DataLayer.Job_FullDetails.CacheItemList.Clear()
			APSV.DataLayer.Job_List.CacheItemList.Clear()
			APSV.DataLayer.Job_SimpleList.CacheItemList.Clear()
			APSV.DataLayer.JobEngineer.CacheItemList.Clear()
			APSV.DataLayer.JobEngineer_List.CacheItemList.Clear()
			APSV.DataLayer.JobIssueAction_Details.CacheItemList.Clear()
			APSV.DataLayer.MachineIssue.CacheItemList.Clear()
			APSV.DataLayer.Timesheet.CacheItemList.Clear()
			APSV.DataLayer.TimesheetList.CacheItemList.Clear()
			APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
		End Sub

	End Class

End Namespace
