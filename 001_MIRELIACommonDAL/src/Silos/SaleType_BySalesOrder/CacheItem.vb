' Cache entry for the sale type query that carries the SalesOrderID filter and turns it into the
' stored procedure's single input parameter. Each read of SQLParameters builds new SqlParameter
' objects, so the list stored in Parameters and the list added to a command are separate.
' LinqParameters returns a copy of that list.
Imports MIRELIA.Common.DAL.Constants.Enums
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.SaleType_BySalesOrder
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Public Property SalesOrderID As Int32?

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            Return params
        End Get
    End Property

    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(SalesOrderID As Int32?)
        Me.SalesOrderID = SalesOrderID

    End Sub
End Class
End Namespace
