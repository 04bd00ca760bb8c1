' Cache entry for the job checklist query, keyed by an optional JobID that becomes the procedure's
' only parameter.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.JobCheckList
Public Class CacheItem : Inherits MIRELIA.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Filter for both the cache lookup and the query. It is Nothing when the item is built with
    ''' the parameterless constructor.
    ''' </summary>
    Property JobID As Integer?

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Builds a new list of new parameter objects on each read, so each command can take its own
    ''' copy.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim result As New List(Of SqlClient.SqlParameter)
            result.Add(ParameterHelper.CreateParameter("JobID", SqlDbType.Int, ParameterDirection.Input, Me.JobID))

            Return result

        End Get
    End Property

    ''' <summary>
    ''' Holds the same single JobID parameter, copied into a separate list.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim result As New List(Of SqlClient.SqlParameter)
            result.AddRange(Me.SQLParameters)

            Return result

        End Get
    End Property

    Public Sub New(ByVal JobID As Integer?)

        Me.JobID = JobID

    End Sub
End Class
End Namespace
