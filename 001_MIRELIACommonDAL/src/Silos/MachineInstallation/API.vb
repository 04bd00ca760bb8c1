' Saves one machine installation key/value entry through the usp_SaveMachineInstallation stored
' procedure and then clears the caches of related silos. Save builds four parameters, opens a
' connection with the credentials given to the constructor, runs the procedure and reads the
' installation id back from the InputOutput parameter into the ProcResult. Any failure is caught
' and passed to Finalise rather than rethrown, so callers must check the returned result. Cache
' expiry and hourglass hiding sit in Finally blocks, so they run whether or not the save succeeds.
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers

Namespace Silos.MachineInstallation
	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials
		''' <summary>
		''' Save neither reads nor adds to this list; it only backs CacheExists.
		''' </summary>
		Friend Property CacheItemList As BlockingCollection(Of Framework.CacheItem) = New BlockingCollection(Of Framework.CacheItem)
		Friend Property CacheName As String = "MachineInstallation"

		Public Sub New(ByVal appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one entry carries the id, so both no match and duplicate
				' ids give False.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Function [Save](ByVal MachineID As Integer?, ByVal MachineInstallationID As Integer?, ByVal MachineInstallationKeyID As Integer?, ByVal MachineInstallationValue As String) As ProcResult
			Dim params As New List(Of SqlParameter)
			Dim webUserName As String = Nothing

			' The activity time is stamped at the start of every call, before any parameter is
			' built.
			APSV.LastActivityDateTime = Date.Now()

			Try
				params.Add(ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
				' InputOutput sends the value passed in and also lets the procedure write one
				' back, which is read after execution as the ReturnValue.
				params.Add(ParameterHelper.CreateParameter("MachineInstallationID", SqlDbType.Int, ParameterDirection.InputOutput, MachineInstallationID))
				params.Add(ParameterHelper.CreateParameter("MachineInstallationKeyID", SqlDbType.Int, ParameterDirection.Input, MachineInstallationKeyID))
				params.Add(ParameterHelper.CreateParameter("MachineInstallationValue", SqlDbType.VarChar, ParameterDirection.Input, MachineInstallationValue))

				Dim result As New ProcResult With {
				.ProcName = "usp_SaveMachineInstallation",
				.RootName = "MachineInstallation",
				.Parameters = params,
				.ProcType = ProcType.SAVE
				}

				APSV.ShowDALHourGlass?.Invoke()

				Dim conn As New Connection()
				Dim cmd As SqlCommand
				Dim startTick As Long = Date.Now().Ticks

				Try
					If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						' A failed open is raised here so that the general Exception catch below
						' records the connection error in the result.
						Throw New Exception(conn.ConnectionError)
					End If

					cmd = New SqlCommand() With {
					.Connection = conn.Conn,
					.CommandType = CommandType.StoredProcedure,
					.CommandTimeout = APSV.DataLayer.GetQueryTimeout(2299),
					.CommandText = result.ProcName
				}

					cmd.Parameters.AddRange(params.ToArray)

					cmd.ExecuteNonQuery()

					' A DBNull id is treated as a failed save and ends up in the Exception catch,
					' not as a normal return.
					If cmd.Parameters("@MachineInstallationID").Value Is DBNull.Value Then
						Throw New Exception("No value was returned for MachineInstallationID")
					Else
						result.ReturnValue = cmd.Parameters("@MachineInstallationID").Value
					End If

					result.Finalise(webUserName, startTick, Nothing, Nothing, Nothing, False)
				Catch ex As SqlException
					' SQL errors and other errors go into different argument positions of
					' Finalise, so they stay distinguishable in the result.
					result.Finalise(webUserName, startTick, Nothing, Nothing, ex, False)
				Catch ex As Exception
					result.Finalise(webUserName, startTick, Nothing, ex, Nothing, False)
				Finally
					' Runs even after a failed or errored save, so related caches are cleared on
					' every attempt.
					CacheExpiry.ExpireSaveRelatedCache()
					If (Not conn Is Nothing) Then
						conn.CloseConn()
					End If
					conn.Dispose()
				End Try

				Return result
			Finally
				' Always runs, including when building a parameter throws before the hourglass was
				' shown.
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function
	End Class
End Namespace
