' Runs the usp_ProcessJob_Close stored procedure for one job and packs the outcome, timing, errors
' and any server info messages into a ProcResult. API.Execute opens a connection from the stored
' credentials and attaches Proc_InfoMessage to that connection while the command runs. Whatever
' happens, it then clears the related silo caches through CacheExpiry before closing the
' connection. Failures, including a connection that will not open, are recorded in the result
' instead of being thrown to the caller.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.Job_Close

	Public Class API

#Region " Private "

		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Holds the server info messages for the current Execute call. It is recreated at the
		''' start of each call and handed to the result in the Finally block.
		''' </summary>
		Private _infoMessage As System.Text.StringBuilder

#End Region

#Region " Friend "

		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
		Friend Property CacheName As String = "Job_Close"

#End Region

#Region " Default CacheItem List Indexer and return value "

		''' <summary>
		''' The whole collection is counted, so this is True only when exactly one cached item has
		''' this ID. No match and duplicate IDs both give False.
		''' </summary>
		Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
			Get
				Return (From item As CacheItem In CacheItemList Where item.CacheItemID = id).Count() = 1
			End Get
		End Property

#End Region

#Region " Public Methods "

		Public Sub New(appDbCredentials As AppDBCredentials)
			MyBase.New()
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' JobID defaults to Nothing and is passed through as the procedure's only parameter.
		''' </summary>
		Public Function Execute(Optional JobID As Integer? = Nothing) As ProcResult
			Dim parameters As New List(Of SqlParameter)
			Dim webUserName As String = Nothing
			APSV.LastActivityDateTime = Date.Now
			Try
				parameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
				Dim result As New ProcResult With {.ProcName = "usp_ProcessJob_Close", .RootName = "Job_Close", .Parameters = parameters, .ProcType = Enums.ProcType.PROCESS}
				APSV.ShowDALHourGlass?.Invoke()
				Dim dBConn As New Framework.Connection
				Dim dbCmd As New SqlCommand
				Dim localStartingTicks As Long = Date.Now.Ticks
				_infoMessage = New System.Text.StringBuilder
				Try
					If dBConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						dbCmd.Connection = dBConn.Conn
						dbCmd.CommandType = CommandType.StoredProcedure
						dbCmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2268) '2268 = Job_Close.usp_ProcessJob_Close
						dbCmd.CommandText = result.ProcName
						dbCmd.Parameters.AddRange(parameters.ToArray)

						' Attached just before the call so that messages raised while the
						' procedure runs end up in _infoMessage.
						AddHandler dbCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
						dbCmd.ExecuteNonQuery()
						result.Finalise(webUserName, localStartingTicks, Nothing, Nothing, Nothing, False)


					Else 'Failed to open a connection
						' The general Exception handler below catches this, so a connection
						' failure lands in the result with the connection's error text instead of
						' reaching the caller.
						Throw New Exception(dBConn.ConnectionError)
					End If
				Catch ex As SqlException
					' SQL errors go in the fifth Finalise argument and all other exceptions in the
					' fourth, which keeps the two kinds separate.
					result.Finalise(webUserName, localStartingTicks, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(webUserName, localStartingTicks, Nothing, ex, Nothing, False)
				Finally
					' Runs on success and failure alike, so the result always carries whatever
					' messages arrived before the call ended.
					result.Information = _infoMessage
					If dbCmd.Connection IsNot Nothing Then RemoveHandler dbCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					' Sits in Finally, so the dependent caches are emptied even when the procedure
					' failed part-way.
					CacheExpiry.ExpireProcessRelatedCache()
					If dBConn IsNot Nothing Then dBConn.CloseConn()
					dBConn.Dispose()
				End Try
				Return result
			Finally
				' The outer Finally turns the busy indicator off even if building the result
				' throws.
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

#End Region

#Region " Private Methods "

		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub

#End Region

	End Class

	''' <summary>
	''' Empties the cache list of each silo named below, so none of them still holds cached items
	''' after a job close has been processed.
	''' </summary>
	Public Class CacheExpiry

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
			APSV.DataLayer.Machine.CacheItemList.Clear()
			APSV.DataLayer.Machine_List.CacheItemList.Clear()
			APSV.DataLayer.Machine_SimpleList.CacheItemList.Clear()
			APSV.DataLayer.MachineIssue.CacheItemList.Clear()
			APSV.DataLayer.Part_List.CacheItemList.Clear()
			APSV.DataLayer.Part_Search.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder.CacheItemList.Clear()
			APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_AncillaryList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_GridList.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_List.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_Machine.CacheItemList.Clear()
			APSV.DataLayer.SalesOrderLine_SparePartList.CacheItemList.Clear()
			APSV.DataLayer.SaleType_BySalesOrder.CacheItemList.Clear()
			APSV.DataLayer.Timesheet.CacheItemList.Clear()
			APSV.DataLayer.TimesheetList.CacheItemList.Clear()
			APSV.DataLayer.TimesheetSummary.CacheItemList.Clear()
		End Sub

	End Class

End Namespace
