' Fetches a job's full details through a stored procedure and keeps the results in an in-memory
' cache on each API instance, keyed by the EngineerUID and JobID pair. Get first drops expired
' entries, then reuses the matching entry with the latest expiry. Only on a miss does it open a
' connection, fill a DataTable, cap it at the configured row limit and add it to the cache.
' CacheItem carries the filter values and turns them into SQL parameters, and the Fields module
' lists column names as strings. The issue-report process also empties this cache list from
' outside.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports System.Data.Common

Namespace Silos.Job_FullDetails

	Public Class API
		Private ReadOnly _appDbCredentials As AppDBCredentials

		''' <summary>
		''' Every Get call on this instance shares this list; entries are added only after a
		''' successful query, and expired ones are removed at the start of the next Get.
		''' </summary>
		Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

		Friend Property CacheName As String = "Job_FullDetails"

		Public ReadOnly Property CacheExists(id As Long) As Boolean
			Get
				' True only when exactly one entry carries the ID, so the result is False both
				' with no entry and with two entries created in the same tick.
				Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
			End Get
		End Property

		Public Sub New(appDbCredentials As AppDBCredentials)
			_appDbCredentials = appDbCredentials
		End Sub

		Public Function [Get](
			Optional EngineerUID As Integer? = Nothing,
			Optional JobID As Integer? = Nothing) As CacheItem

			' Starts as a blank item holding only the filters; a cache match below replaces this
			' reference, otherwise this item is filled and cached.
			Dim item = New CacheItem(EngineerUID, JobID)
			item.ProcName = "usp_GetJob_FullDetails"
			item.RootName = "Job_FullDetails"
			item.RootDisplayName = "Job_FullDetails"

			Dim webUserName As String = Nothing

			APSV.LastActivityDateTime = Now

			Try
				'' purge cacheitems that have expired
				For n As Integer = 1 To CacheItemList.Count
					' Each pass takes one item and puts it back only if it has not yet expired, so
					' with three items of which one has expired the loop runs three times and
					' re-adds two; a failed TryTake adds nothing.
					Dim taken As CacheItem = Nothing
					If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Now Then CacheItemList.Add(taken)
				Next

				'' look for existing item in cache
				For Each cacheitem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
					' The list is walked by descending expiry, so the match with the latest expiry
					' wins; truncated and complete items are reused only when both filters pass
					' ExactMatch.
					If cacheitem.IsMaxRows Then
						If cacheitem.EngineerUID.ExactMatch(EngineerUID) AndAlso
						   cacheitem.JobID.ExactMatch(JobID) Then
							item = cacheitem
							Exit For
						End If
					Else
						If Not cacheitem.EngineerUID.ExactMatch(EngineerUID) Then Continue For
						If Not cacheitem.JobID.ExactMatch(JobID) Then Continue For
						item = cacheitem
						Exit For
					End If
				Next

				'' if cache is empty then repopulate
				If item.MasterData Is Nothing Then

					'' add to cache
					item.CacheItemID = Now.Ticks

					' Timeout, expiry and row cap are read again on each miss, so a changed
					' setting applies to the next query but not to items already cached.
					item.QueryTimeout = APSV.DataLayer.GetQueryTimeout(2284)
					item.CacheExpiryMins = APSV.DataLayer.GetCacheExpiryMins(2284)
					item.MaxRows = APSV.DataLayer.GetMaxRows(2284)

					'' open connection to db
					Dim conn As New Connection
					Dim cmd As SqlClient.SqlCommand
					Dim da As New SqlClient.SqlDataAdapter
					Dim dt As New DataTable

					' Captured before connecting and passed to Finalise on every outcome, success
					' or failure.
					Dim AccessDateTime = Now.Ticks

					' SQLParameters builds new parameter objects on each read, so the list kept on
					' the item and the array attached to the command below are separate instances.
					item.Parameters = item.SQLParameters

					Try
						APSV.ShowDALHourGlass?.Invoke()

						'' connect to db
						If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
							' A failed open becomes a general exception, so the generic Catch
							' below records it with the connection's error text.
							Throw New Exception(conn.ConnectionError)
						End If

						'' execute proc
						cmd = New SqlClient.SqlCommand With {
							.Connection = conn.Conn,
							.CommandType = CommandType.StoredProcedure,
							.CommandTimeout = item.QueryTimeout,
							.CommandText = item.ProcName
						}
						cmd.Parameters.AddRange(item.SQLParameters.ToArray)

						da.SelectCommand = cmd

						dt.BeginLoadData()
						da.Fill(dt)
						dt.EndLoadData()

						'' check if this is maxrows
						If dt.Rows.Count > item.MaxRows Then
							' With MaxRows 500 and 620 rows returned, the first 500 are kept and
							' the item is flagged. If MaxRows is Nothing the comparison is not
							' True, so nothing is cut. A cap of 0 with any rows keeps an empty
							' table with the same columns.
							item.IsMaxRows = True
							dt = If(item.MaxRows.Value <= 0, dt.Clone(), dt.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable)
						End If

						item.MasterData = dt

						' Only this path caches the item; an exception while connecting or filling
						' skips it, so failures are never stored and the next call tries again.
						CacheItemList.Add(item)
						item.Finalise(webUserName, AccessDateTime, Nothing, Nothing, Nothing, False)

					Catch ex As SqlClient.SqlException
						' SQL errors and other errors go into different argument positions of
						' Finalise.
						item.Finalise(webUserName, AccessDateTime, Nothing, Nothing, ex, False)
					Catch ex As Exception
						item.Finalise(webUserName, AccessDateTime, Nothing, ex, Nothing, False)
					Finally
						'' close connection
						If conn IsNot Nothing Then
							conn.CloseConn()
						End If
						conn.Dispose()
						da.Dispose()
					End Try

					' A failed item is returned at once without calling the row-cap handler, while
					' the outer Finally still runs.
					If Not item.Success Then
						Return item
					End If

				End If

				' Both fresh and cached items reach this point, so a truncated result fires the
				' handler on every call that returns it.
				If item.IsMaxRows Then
					APSV.HandleDALIsMaxRows?.Invoke(item)
				End If

				'' return row
				Return item

			Finally
				' Runs on every exit from Get, including cache hits and failures.
				APSV.HideDALHourGlass?.Invoke()
			End Try

		End Function
	End Class

	Public Class CacheExpiry
	End Class

	''' <summary>
	''' Adds the two filter values to the framework item; Get uses them to decide cache matches, and
	''' they also become the procedure's parameters.
	''' </summary>
	Public Class CacheItem
		Inherits Framework.CacheItem

		Public Property EngineerUID As Integer?
		Public Property JobID As Integer?

		Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
			Get
				Dim Params As New List(Of SqlClient.SqlParameter)
				' Both are added as Int input parameters whatever their value, so the list always
				' has exactly two entries and is rebuilt on each read.
				Params.Add(CreateParameter("EngineerUID", SqlDbType.Int, ParameterDirection.Input, EngineerUID))
				Params.Add(CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
				Return Params
			End Get
		End Property

		Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
			Get
				Dim Params As New List(Of SqlClient.SqlParameter)
				' A second list holding the parameters from a fresh SQLParameters read.
				Params.AddRange(SQLParameters)
				Return Params
			End Get
		End Property

		''' <summary>
		''' Leaves both filters as Nothing.
		''' </summary>
		Public Sub New()
		End Sub

		Public Sub New(EngineerUID As Integer?, JobID As Integer?)
			Me.EngineerUID = EngineerUID
			Me.JobID = JobID
		End Sub
	End Class

	''' <summary>
	''' Each entry's value is the same text as its name.
	''' </summary>
	Public Module Fields

		Public ACCEPTANCECUSTOMERCONTACTNAME As String = "ACCEPTANCECUSTOMERCONTACTNAME"

		Public CLIENTNAME As String = "CLIENTNAME"

		Public CLIENTORDERNUMBER As String = "CLIENTORDERNUMBER"

		Public COANO As String = "COANO"

		Public CUSTOMERREMARKS As String = "CUSTOMERREMARKS"

		Public ENGINEERREMARKS As String = "ENGINEERREMARKS"

		Public ENGINEERUID As String = "ENGINEERUID"

		Public FULLJOBNUMBER As String = "FULLJOBNUMBER"

		Public ISCOMPLETE As String = "ISCOMPLETE"

		Public ISMACHINEFULLYOPERATIONAL As String = "ISMACHINEFULLYOPERATIONAL"

		Public ISSAFETYFUNCTIONSOPERATIONAL As String = "ISSAFETYFUNCTIONSOPERATIONAL"

		Public ISWARRANTY As String = "ISWARRANTY"

		Public JOBDATE As String = "JOBDATE"

		Public JOBID As String = "JOBID"

		Public JOBSTATUSNAME As String = "JOBSTATUSNAME"

		Public JOBTYPEID As String = "JOBTYPEID"

		Public JOBTYPENAME As String = "JOBTYPENAME"

		Public LADDER As String = "LADDER"

		Public LASTTIMESHEETDATE As String = "LASTTIMESHEETDATE"

		Public MACHINECONTROLSYSTEMNAME As String = "MACHINECONTROLSYSTEMNAME"

		Public MACHINEFULLNAME As String = "MACHINEFULLNAME"

		Public MACHINEMODELNAME As String = "MACHINEMODELNAME"

		Public MAINADDRESS1 As String = "MAINADDRESS1"

		Public MAINADDRESS2 As String = "MAINADDRESS2"

		Public MAINADDRESS3 As String = "MAINADDRESS3"

		Public MAINASOFTWARE As String = "MAINASOFTWARE"

		Public MAINBSOFTWARE As String = "MAINBSOFTWARE"

		Public NCCONTROLUNIT As String = "NCCONTROLUNIT"

		Public NCMODEL As String = "NCMODEL"

		Public NCSERIALNO As String = "NCSERIALNO"

		Public OEMNO As String = "OEMNO"

		Public PHONE As String = "PHONE"

		Public REPORTISSUEDATE As String = "REPORTISSUEDATE"

		Public SERIALNO As String = "SERIALNO"

		Public ISACCTESTCHARTCHECKED As String = "ISACCTESTCHARTCHECKED"

		Public ISALARMPROCEDURECHECKED As String = "ISALARMPROCEDURECHECKED"

		Public ISCOOLANTANDOILREFILPOINTSCHECKED As String = "ISCOOLANTANDOILREFILPOINTSCHECKED"

		Public ISCOOLANTSYSTEMCHECKED As String = "ISCOOLANTSYSTEMCHECKED"

		Public ISDATAPARAMETERSBACKEDUPCHECKED As String = "ISDATAPARAMETERSBACKEDUPCHECKED"

		Public ISDIAGNOSTICPROCEDURECHECKED As String = "ISDIAGNOSTICPROCEDURECHECKED"

		Public ISDISPLAYSCREENSCHECKED As String = "ISDISPLAYSCREENSCHECKED"

		Public ISMACHINECOMPONENTSETUPCHECKED As String = "ISMACHINECOMPONENTSETUPCHECKED"

		Public ISMACHINEFULLYCLEANEDCHECKED As String = "ISMACHINEFULLYCLEANEDCHECKED"

		Public ISMACHINEFULLYOPERATIONALCHECKED As String = "ISMACHINEFULLYOPERATIONALCHECKED"

		Public ISMACHININGOFCOMPONENTCHECKED As String = "ISMACHININGOFCOMPONENTCHECKED"

		Public ISMANUALSCHECKED As String = "ISMANUALSCHECKED"

		Public ISMCBOLTEDDOWNCHECKED As String = "ISMCBOLTEDDOWNCHECKED"

		Public ISNAMEPLATESCHECKED As String = "ISNAMEPLATESCHECKED"

		Public ISOPERATIONPANELCHECKED As String = "ISOPERATIONPANELCHECKED"

		Public ISOPTIONSCHECKED As String = "ISOPTIONSCHECKED"

		Public ISPARAMETERLISTCHECKED As String = "ISPARAMETERLISTCHECKED"

		Public ISPROBINGSYSTEMCHECKED As String = "ISPROBINGSYSTEMCHECKED"

		Public ISPROGRAMMINGASSISTANCECHECKED As String = "ISPROGRAMMINGASSISTANCECHECKED"

		Public ISRELATIVEPARAMETERCHECKED As String = "ISRELATIVEPARAMETERCHECKED"

		Public ISSAFETYFUNCTIONSOPERATIONALCHECKED As String = "ISSAFETYFUNCTIONSOPERATIONALCHECKED"

		Public ISSAFETYOPERATIONSCHECKED As String = "ISSAFETYOPERATIONSCHECKED"

		Public ISTOOLEYETOOLLENGTHCALIBRATIONCHECKED As String = "ISTOOLEYETOOLLENGTHCALIBRATIONCHECKED"

		Public ISTOOLINGCHECKED As String = "ISTOOLINGCHECKED"

		Public ISTOOLKITCHECKED As String = "ISTOOLKITCHECKED"

		Public ISTOOLSETTINGCHECKED As String = "ISTOOLSETTINGCHECKED"

		Public ISXVALUEMACHININGCENTRE As String = "ISXVALUEMACHININGCENTRE"

		Public ISXYVALUELATHE As String = "ISXYVALUELATHE"

		Public ISXYVALUEMACHININGCENTRE As String = "ISXYVALUEMACHININGCENTRE"

		Public ISXZVALUELATHE As String = "ISXZVALUELATHE"

		Public ISXZVALUEMACHININGCENTRE As String = "ISXZVALUEMACHININGCENTRE"

		Public ISYVALUEMACHININGCENTRE As String = "ISYVALUEMACHININGCENTRE"

		Public ISYZVALUELATHE As String = "ISYZVALUELATHE"

		Public ISYZVALUEMACHININGCENTRE As String = "ISYZVALUEMACHININGCENTRE"

		Public ENGINEERUSERDISPLAYNAME As String = "ENGINEERUSERDISPLAYNAME"

	End Module

End Namespace
