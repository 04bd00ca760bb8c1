' Extends the framework cache item with the JobID that API.Get matches cached items on and sends
' to the stored procedure. JobID may be Nothing and is passed as is into the JobID parameter.
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.AdditionalDemoItem


Public Class CacheItem
  Inherits Framework.CacheItem

  Public Property JobID As Integer?

  ''' <summary>
  ''' Built anew on each read, so each command gets fresh SqlParameter objects, since a SqlParameter
  ''' cannot belong to two commands.
  ''' </summary>
  Public ReadOnly Property SQLParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
      parameters.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, JobID))
      Return parameters
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of SqlClient.SqlParameter)
    Get
      Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)
      parameters.AddRange(SQLParameters)
      Return parameters
    End Get
  End Property

  Public Sub New()

  End Sub


  Public Sub New(ByVal JobID As Integer?)
    Me.JobID = JobID
  End Sub

End Class


End Namespace
