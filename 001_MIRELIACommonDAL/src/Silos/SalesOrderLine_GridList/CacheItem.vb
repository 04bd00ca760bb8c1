' Holds one cached grid-list query result, extending the framework cache item with the
' SalesOrderID filter. The API matches cache entries on that filter and sends it to the stored
' procedure.
Namespace Silos.SalesOrderLine_GridList

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Property SalesOrderID As Integer?

    ''' <summary>
    ''' Rebuilt on each read, with SalesOrderID passed as an Int input; a null ID is handed to
    ''' CreateParameter as it is.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim sqlParams As New List(Of SqlClient.SqlParameter)
            sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            Return sqlParams
        End Get
    End Property

    ''' <summary>
    ''' A new list holding the same parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim sqlParams As New List(Of SqlClient.SqlParameter)
            sqlParams.AddRange(SQLParameters)
            Return sqlParams
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(SalesOrderID As Integer?)
        Me.SalesOrderID = SalesOrderID
    End Sub

End Class

End Namespace
