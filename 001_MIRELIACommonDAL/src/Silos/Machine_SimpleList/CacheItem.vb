Imports MIRELIA.Common.Helpers

Namespace Silos.Machine_SimpleList
	''' <summary>
	''' The four criteria both key the cache in API.Get and build the procedure parameters and the
	''' LINQ filter.
	''' </summary>
	Public Class CacheItem
		Inherits DAL.Framework.CacheItem

#Region " Public Instance Properties "
		''' <summary>
		''' The specific ID key for the respective database record.
		''' </summary>
		Public Overloads Property ClientID As Integer?

		''' <summary>
		''' Filter by flagged records.
		''' </summary>
		Public Overloads Property IsConfirmedOrder As Boolean

		''' <summary>
		''' The specific ID key for the respective database record.
		''' </summary>
		Public Overloads Property MachineID As Integer?

		''' <summary>
		''' The specific ID key for the respective database record.
		''' </summary>
		Public Overloads Property MachineRangeID As Integer?

		''' <summary>
		''' SQL-specific parameters corresponding to the topmost defined critieria properties for querying the underlying stored procedure.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
			Get
				' A new list is built on each read, so callers never share parameter objects
				' between commands.
				Dim params As New List(Of SqlClient.SqlParameter)
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsConfirmedOrder", SqlDbType.Bit, ParameterDirection.Input, IsConfirmedOrder))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
				params.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineRangeID", SqlDbType.Int, ParameterDirection.Input, MachineRangeID))
				Return params
			End Get
		End Property

		''' <summary>
		''' LINQ-specific parameters corresponding to the topmost defined critieria properties for initially querying the underlying stored procedure when linq-filtered extended properties have been supplied by the UI.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
			Get
				' Always holds the same four entries as SQLParameters, so ApplyLinq always takes
				' its filtering branch.
				Dim params As New List(Of SqlClient.SqlParameter)
				params.AddRange(Me.SQLParameters)
				Return params
			End Get
		End Property
#End Region

#Region " Constructors "
		Public Sub New()
		End Sub

		''' <summary>
		''' Stores the values corresponding to the topmost defined criteria properties of a CacheItem.
		''' </summary>
		Public Sub New(ClientID As Integer?, IsConfirmedOrder As Boolean, MachineID As Integer?, MachineRangeID As Integer?)
			Me.ClientID = ClientID
			Me.IsConfirmedOrder = IsConfirmedOrder
			Me.MachineID = MachineID
			Me.MachineRangeID = MachineRangeID
		End Sub
#End Region

#Region " Public Methods "
		''' <summary>
		''' Allows for filtration of the master data against all public properties of this table through LINQ.
		''' </summary>
		Public Function ApplyLinq(ClientID As Integer?, MachineID As Integer?, MachineRangeID As Integer?) As CacheItem
			' IsConfirmedOrder comes from the cached item. API.Get reuses an item only when this
			' value equals the requested one.
			Dim returnValue As New CacheItem(Me.ClientID, IsConfirmedOrder, Me.MachineID, Me.MachineRangeID)

			With returnValue
				' Requested criteria replace the cached ones. Example: a cached ClientID of
				' Nothing and a request for ClientID 7 returns an item marked 7 holding only
				' client 7 rows.
				.ClientID = ClientID
				.MachineID = MachineID
				.MachineRangeID = MachineRangeID
				.CacheItemID = Me.CacheItemID
				.CacheExpiryMins = Me.CacheExpiryMins
				.ExpiryDateTime = Me.ExpiryDateTime
				.ProcName = Me.ProcName
				.RootName = Me.RootName
				.RootDisplayName = Me.RootDisplayName
				.IsMaxRows = Me.IsMaxRows
			End With

			'Filters the data using LINQ for use by the UI on circumstances where direct paramaterization (vs. client-side filtering) is not tolerable.
			If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
				Dim dataRows As IEnumerable(Of DataRow)

				Try
					' A null criterion leaves that column unfiltered. A row whose column is null
					' never matches a non-null criterion, because the nullable comparison yields
					' Nothing.
					dataRows = (From row In Me.MasterData.AsEnumerable() _
																	Where (returnValue.ClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID) = returnValue.ClientID) _
																	AndAlso (returnValue.MachineID Is Nothing OrElse row.Field(Of Integer?)(Fields.MACHINEID) = returnValue.MachineID) _
																	AndAlso (returnValue.MachineRangeID Is Nothing OrElse row.Field(Of Integer?)(Fields.MACHINERANGEID) = returnValue.MachineRangeID) _
																Select row)
				Catch ex As Exception
					Throw New Exception("Linq filtering exception for Machine_SimpleList", ex)
				End Try

				'Returns the filtered data if there are records.
				If dataRows IsNot Nothing AndAlso dataRows.Count > 0 Then
					' CopyToDataTable throws on an empty sequence, hence the Count check and the
					' schema-only Clone below.
					returnValue.MasterData = dataRows.CopyToDataTable
				Else
					'Returns the data with the column names but with no rows.
					returnValue.MasterData = Me.MasterData.Clone
				End If
			Else
				'Makes a copy of the existing dataset.
				returnValue.MasterData = Me.MasterData.Copy()
			End If

			Return returnValue
		End Function
#End Region

	End Class
End Namespace
