' A cache entry for machine installation detail lookups, keyed by a nullable machine id and
' installation type id. It extends the framework cache item and turns its two keys into
' stored-procedure input parameters.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.MachineInstallationDetails
	Public Class CacheItem
		Inherits Framework.CacheItem

		Public Property MachineID As Integer?
		Public Property MachineInstallationTypeID As Integer?

		''' <summary>
		''' Builds a new list and new parameter objects on every read, so two commands never share
		''' one SqlParameter instance.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim params As New List(Of SqlParameter)
				params.Add(ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
				params.Add(ParameterHelper.CreateParameter("MachineInstallationTypeID", SqlDbType.Int, ParameterDirection.Input, MachineInstallationTypeID))
				Return params
			End Get
		End Property

		''' <summary>
		''' Holds the same two parameters as SQLParameters, built fresh through that property.
		''' </summary>
		Public ReadOnly Property LinqParameters As List(Of SqlParameter)
			Get
				Dim params As New List(Of SqlParameter)
				params.AddRange(SQLParameters)
				Return params
			End Get
		End Property

		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Null keys are stored as given and passed to the procedure as null inputs.
		''' </summary>
		Public Sub New(ByVal MachineID As Integer?, ByVal MachineInstallationTypeID As Integer?)
			MyBase.New()
			Me.MachineID = MachineID
			Me.MachineInstallationTypeID = MachineInstallationTypeID
		End Sub

	End Class
End Namespace
