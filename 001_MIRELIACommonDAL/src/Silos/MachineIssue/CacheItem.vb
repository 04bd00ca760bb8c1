' A cache entry for machine issue lookups, holding the two nullable keys that Get matches exactly
' and passes to the procedure. It extends the framework cache item, which supplies the expiry,
' data and result members the API uses.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.MachineIssue
	Public Class CacheItem
		Inherits Framework.CacheItem

		' ***********************************************************
		' Note: there are 2 parameters in usp_GetMachineIssue all of which are key features
		' ***********************************************************
		Public Property JobID As Integer?
		Public Property MachineID As Integer?

		''' <summary>
		''' Called twice per fetch, once for the stored Parameters and once for the command, and
		''' each call yields new parameter objects.
		''' </summary>
		Public ReadOnly Property SQLParameters As List(Of SqlParameter)
			Get
				Dim params As New List(Of SqlParameter)
				params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
				params.Add(ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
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
		''' Get uses this constructor so that a new item already carries the requested keys before
		''' any cache lookup.
		''' </summary>
		Public Sub New(ByVal JobID As Integer?, ByVal MachineID As Integer?)
			MyBase.New()
			Me.JobID = JobID
			Me.MachineID = MachineID
		End Sub


	End Class
End Namespace
