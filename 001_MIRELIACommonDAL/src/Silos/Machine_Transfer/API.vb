Namespace Silos.Machine_Transfer
	''' <summary>
	''' Runs the transfer procedure. Its CacheItemList is never filled by the code here.
	''' </summary>
	Public Class API

		Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
		Private _infoMessage As System.Text.StringBuilder

#Region " Properties "
		Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of DAL.Framework.CacheItem)

		Friend Property CacheName As String

		''' <summary>
		''' Indicates whether exactly one cache item with the specified ID exists.
		''' </summary>
		Default Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' Returns False both when no item carries the ID and when more than one does.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property
#End Region

#Region " Constructors "
		''' <summary>
		''' API for Machine Transfer.
		''' </summary>
		''' <remarks>
		'''* Transfers all machine items from selected machine into chosen machine 
		'''</remarks>
		Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
			MyBase.New()

			'Initializes behavior settings for child API that manages/finalises request criteria, cache indexation, cache list updates, caching of cache item lists, etc.
			Me.CacheName = "Machine_Transfer"

			'Establishes the application database.
			_appDbCredentials = appDbCredentials
		End Sub
#End Region

#Region " Public Methods "
		''' <summary>
		''' Executes a Machine Transfer.
		''' </summary>
		''' <remarks>
		'''* Transfers all machine items from selected machine into chosen machine
		'''</remarks>
		Public Function Execute(Optional ByVal MachineID As Integer? = Nothing,
																							Optional ByVal ToClientID As Integer? = Nothing,
																							Optional ByVal ToMachineID As Integer? = Nothing) As DAL.Framework.ProcResult
			Dim parameters As New List(Of SqlClient.SqlParameter)
			Dim returnValue As DAL.Framework.ProcResult

			' Stays Nothing when handed to Finalise. Server messages are gathered in _infoMessage
			' instead.
			Dim webUserName As String = Nothing

			MIRELIA.Common.Helpers.APSV.LastActivityDateTime = Date.Now

			Try
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ToClientID", SqlDbType.Int, ParameterDirection.Input, ToClientID))
				' InputOutput, so the procedure's value for it is read back after execution as the
				' result.
				parameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ToMachineID", SqlDbType.Int, ParameterDirection.InputOutput, ToMachineID))

				returnValue = New DAL.Framework.ProcResult With {
					.ProcName = "usp_ProcessMachine_Transfer",
					.RootName = "Machine_Transfer",
					.Parameters = parameters,
					.ProcType = DAL.Constants.Enums.ProcType.PROCESS}

				MIRELIA.Common.Helpers.APSV.ShowDALHourGlass?.Invoke()

				Dim dbConnection As New DAL.Framework.Connection
				Dim command As New SqlClient.SqlCommand
				Dim dalTimer As Long = Date.Now.Ticks

				_infoMessage = New Text.StringBuilder
				Try
					If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
						'Throws an exception error if a database connection could not be established.
						Throw New Exception(dbConnection.ConnectionError)
					End If

					'Links and configures the command class to the same connection and references to the desired procedure and its parameters.
					command.Connection = dbConnection.Conn
					command.CommandType = CommandType.StoredProcedure
					command.CommandTimeout = MIRELIA.Common.Helpers.APSV.DataLayer.GetQueryTimeout(2155)
					command.CommandText = returnValue.ProcName
					command.Parameters.AddRange(parameters.ToArray())

					'Executes the query with the associated parameters that have been defined by the cache item.
					' Attached before execution so every info message raised during the procedure
					' is captured.
					AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
					command.ExecuteNonQuery()

					'Retrieves the return value.    
					If command.Parameters("@ToMachineID").Value Is DBNull.Value Then
						' A database null maps to an empty ReturnValue.
						returnValue.ReturnValue = Nothing
					Else
						returnValue.ReturnValue = DirectCast(command.Parameters("@ToMachineID").Value, Integer?)
					End If

					returnValue.Finalise(webUserName, dalTimer, Nothing, Nothing, Nothing, Nothing)

				Catch ex As SqlClient.SqlException
					returnValue.Finalise(webUserName, dalTimer, Nothing, Nothing, ex, Nothing)

				Catch ex As Exception
					returnValue.Finalise(webUserName, dalTimer, Nothing, ex, Nothing, Nothing)

				Finally
					' Set in Finally, so messages gathered before a failure are still returned.
					returnValue.Information = _infoMessage

					' Detached so later messages on this connection are not appended. The related
					' cache is expired on both success and failure, before the connection closes.
					If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

					'Clears cache.
					CacheExpiry.ExpireProcessRelatedCache()

					If dbConnection IsNot Nothing Then dbConnection.CloseConn()
					dbConnection.Dispose()

				End Try

				' Returned from inside the outer Try, whose Finally still hides the hourglass.
				Return returnValue

			Finally
				MIRELIA.Common.Helpers.APSV.HideDALHourGlass?.Invoke()

			End Try
		End Function

		''' <summary>
		''' Appends one line per server message. Each Execute call starts a new builder.
		''' </summary>
		Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
			_infoMessage.AppendLine(e.Message)
		End Sub
#End Region

	End Class
End Namespace
