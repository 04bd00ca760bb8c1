Imports CloudStreet
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports System.Data.SqlClient

Namespace Silos.MachineRange

	''' <summary>
	''' Cache entry for MachineRange results. It keeps the two filter values that become procedure
	''' parameters and can build a filtered copy of its MasterData without running the query again.
	''' </summary>
	Public Class CacheItem
		Inherits DAL.Framework.CacheItem

		''' <summary>
		''' When True, ApplyLinq keeps only rows whose ISACTIVE is true. When False, rows are kept
		''' whether active or not.
		''' </summary>
		Property IsActive As Boolean

		''' <summary>
		''' Nothing means no range filter.
		''' </summary>
		Property MachineRangeID As Integer?

		''' <summary>
		''' A new list is built on every read from the current property values, and a Nothing
		''' MachineRangeID is passed through as it stands.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim prms = New List(Of SqlParameter) From {
					ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, Me.IsActive),
					ParameterHelper.CreateParameter("MachineRangeID", SqlDbType.Int, ParameterDirection.Input, Me.MachineRangeID)
				}
				Return prms
			End Get
		End Property

		''' <summary>
		''' Returns a separate list, so callers can change it without touching SQLParameters.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim prms = New List(Of SqlParameter)
				prms.AddRange(SQLParameters)
				Return prms
			End Get
		End Property

		Sub New()
		End Sub

		Sub New(IsActive As Boolean,
		        MachineRangeID As Integer?
		        )
			Me.IsActive = IsActive
			Me.MachineRangeID = MachineRangeID
		End Sub

		''' <summary>
		''' Creates a copy of this CacheItem instance, filtered
		''' according to the specified criteria.
		''' </summary>
		Public Function ApplyLinq(IsActive As Boolean,
		                          MachineRangeID As Integer?
		                          ) As CacheItem
			' The constructor is given this item's values, but the With initialiser then
			' overwrites them with the arguments, so the copy filters by the arguments.
			Dim newCacheItem = New CacheItem(Me.IsActive,
			                                 Me.MachineRangeID
			                                 ) With {
				.IsActive = IsActive,
				.MachineRangeID = MachineRangeID
			}

			' The copy keeps the source's cache ID, expiry and procedure details, so only its data
			' differs.
			With newCacheItem
				.CacheItemID = CacheItemID
				.CacheExpiryMins = CacheExpiryMins
				.ExpiryDateTime = ExpiryDateTime
				.ProcName = ProcName
				.RootName = RootName
				.RootDisplayName = RootDisplayName
				.IsMaxRows = IsMaxRows
			End With

			If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
				Dim filteredRows As IEnumerable(Of DataRow)

				Try
					' For example, IsActive=True with MachineRangeID=5 keeps active rows whose
					' MACHINERANGEID is 5, while IsActive=False with MachineRangeID=Nothing keeps
					' every row.
					filteredRows = From row In Me.MasterData
					               Where
					               If(newCacheItem.IsActive = False OrElse (newCacheItem.IsActive = True AndAlso row.Field(Of Boolean)(Fields.ISACTIVE) = True), True, False) AndAlso
					               If(newCacheItem.MachineRangeID Is Nothing, True, If(newCacheItem.MachineRangeID Is Nothing, False, row.Field(Of Integer?)(Fields.MACHINERANGEID) = newCacheItem.MachineRangeID))
					               Select row

				Catch ex As Exception
					Throw New Exception("Linq filtering exception for MachineRange", ex)
				End Try

				If filteredRows IsNot Nothing AndAlso filteredRows.Count > 0 Then
					newCacheItem.MasterData = filteredRows.CopyToDataTable
				Else
					' CopyToDataTable throws on an empty sequence, so when nothing matches, Clone
					' gives an empty table with the same columns.
					newCacheItem.MasterData = Me.MasterData.Clone
				End If

			Else
				newCacheItem.MasterData = Me.MasterData.Copy
			End If
			Return newCacheItem
		End Function

	End Class

	''' <summary>
	''' Column names used to read MasterData rows. Field throws if a name is not a column of the
	''' table.
	''' </summary>
	Public Module Fields
		Public ISACTIVE As String = "ISACTIVE"
		Public MACHINERANGEID As String = "MACHINERANGEID"
		Public MACHINERANGENAME As String = "MACHINERANGENAME"
	End Module

End Namespace
