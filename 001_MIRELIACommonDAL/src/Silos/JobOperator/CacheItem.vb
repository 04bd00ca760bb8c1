' Cache entry for JobOperator Get results that adds the JobID filter to the framework entry and
' turns it into stored-procedure parameters.
Namespace Silos.JobOperator

Public Class CacheItem
Inherits Framework.CacheItem

Public Sub New()
End Sub

Public Sub New(
    ByVal JobID As Integer?)
    Me.JobID = JobID
End Sub

Public Property JobID As Integer?

''' <summary>
''' Builds new SqlParameter objects on every read, so each command gets its own instances.
''' </summary>
Public ReadOnly Property SQLParameters As List(Of System.Data.SqlClient.SqlParameter)
    Get
        Dim result As New List(Of SqlClient.SqlParameter)
        result.Add(Helpers.ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, Me.JobID))
        Return result
    End Get
End Property

''' <summary>
''' A new list holding a fresh set taken from SQLParameters.
''' </summary>
Public ReadOnly Property LinqParameters As List(Of System.Data.SqlClient.SqlParameter)
    Get
        Dim result As New List(Of SqlClient.SqlParameter)
        result.AddRange(SQLParameters)
        Return result
    End Get
End Property

End Class

End Namespace
