' Cache entry for one job lookup, keyed by the nullable JobID that Get matches on and sends as the
' procedure's single input parameter; SQLParameters builds a fresh one-item list on each read and
' LinqParameters returns a copy of it.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Job

  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property JobID As Integer?

    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)
        params.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
        Return params
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
      Get
        Dim linqParams As New List(Of SqlParameter)
        linqParams.AddRange(SQLParameters)
        Return linqParams
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(JobID As Integer?)
      Me.JobID = JobID
    End Sub

  End Class

End Namespace
