' Cache entry type for job status results. Both lists are empty because the procedure takes no
' parameters.
Namespace Silos.JobStatus
Public Class CacheItem
    Inherits Framework.CacheItem
    
    ''' <summary>
    ''' A new empty list on each read, sent as is to the command.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
        
        Return params
        End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property
    
End Class
End Namespace
