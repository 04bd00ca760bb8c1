' Adds order status parameter lists to the framework cache item; both lists are empty, so the
' stored procedure gets no parameters.
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.OrderStatus
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)()
            Return parameters
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a separate list, which is also empty.
    ''' </summary>
    ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim parameters As List(Of SqlClient.SqlParameter) = New List(Of SqlClient.SqlParameter)()
            parameters.AddRange(SQLParameters)
            Return parameters
        End Get
    End Property

End Class
End Namespace
