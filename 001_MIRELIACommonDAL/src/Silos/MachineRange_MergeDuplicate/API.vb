Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Text

Namespace Silos.MachineRange_MergeDuplicate

	''' <summary>
	''' Runs the machine range merge-duplicate procedure and returns its outcome, server messages
	''' and timing in a ProcResult, without rethrowing database errors.
	''' </summary>
	Public Class API
		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
		Private _infoMessage As StringBuilder

		Friend Property CacheItemList As BlockingCollection(Of DAL.Framework.CacheItem) = New BlockingCollection(Of DAL.Framework.CacheItem)
		Friend Property CacheName As String = "MachineRange_MergeDuplicate"
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' Gives True only when exactly one item has the ID. Both zero matches and
				' duplicates give False.
				Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		''' <summary>
		''' MachineRangeID is sent as InputOutput, and the value the procedure writes back becomes
		''' ReturnValue.
		''' </summary>
		Public Function Execute(Optional ByVal MachineRangeID As Integer? = Nothing,
		                        Optional ByVal NewMachineRangeID As Integer? = Nothing
		                        ) As ProcResult
			Dim pms As New List(Of SqlParameter)
			Dim webUserName As String = Nothing

			APSV.LastActivityDateTime = DateTime.Now

			Try
				pms.Add(ParameterHelper.CreateParameter("MachineRangeID", SqlDbType.Int, ParameterDirection.InputOutput, MachineRangeID))
				pms.Add(ParameterHelper.CreateParameter("NewMachineRangeID", SqlDbType.Int, ParameterDirection.Input, NewMachineRangeID))

				Dim result = New ProcResult With {.ProcName = "usp_ProcessMachineRange_MergeDuplicate", .RootName = "MachineRange_MergeDuplicate", .Parameters = pms, .ProcType = Enums.ProcType.PROCESS}

				' The hourglass is hidden in the outer Finally, so it is hidden on every path,
				' including failures.
				APSV.ShowDALHourGlass?.Invoke()

				Dim cn = New DAL.Framework.Connection
				Dim cmd = New SqlCommand
				Dim startTime As Long = DateTime.Now.Ticks

				' A new builder for each call holds only the messages from this run.
				_infoMessage = New StringBuilder
				Try
					' A failed open is raised here, then caught below and recorded in the result.
					If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						Throw New Exception(cn.ConnectionError)
					End If
					cmd.Connection = cn.Conn
					cmd.CommandType = CommandType.StoredProcedure
					cmd.CommandTimeout = APSV.DataLayer.GetQueryTimeout(10757)
					cmd.CommandText = result.ProcName
					cmd.Parameters.AddRange(pms.ToArray)

					' The handler is attached before execution so that informational messages sent
					' during the run are collected.
					AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					cmd.ExecuteNonQuery()

					' A DBNull output becomes Nothing rather than failing the Integer? conversion.
					If cmd.Parameters("@MachineRangeID").Value Is DBNull.Value Then
						result.ReturnValue = Nothing
					Else
						result.ReturnValue = CType(cmd.Parameters("@MachineRangeID").Value, Integer?)
					End If

					result.Finalise(webUserName, startTime, Nothing, Nothing, Nothing, False)

				Catch ex As SqlException
					' SQL errors and other exceptions go to different Finalise arguments, so the
					' result can tell them apart. Neither is rethrown, so the caller must check
					' the result.
					result.Finalise(webUserName, startTime, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(webUserName, startTime, Nothing, ex, Nothing, False)
				Finally
					result.Information = _infoMessage
					If cmd.Connection IsNot Nothing Then
						RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
					End If

					' Caches are expired whether or not the procedure succeeded.
					CacheExpiry.ExpireProcessRelatedCache()

					If cn IsNot Nothing Then cn.CloseConn()
					cn.Dispose()
				End Try

				Return result

			Finally
				APSV.HideDALHourGlass?.Invoke()
			End Try
		End Function

		Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
			' Each server message is added on its own line.
			_infoMessage.AppendLine(e.Message)
		End Sub

	End Class

End Namespace
