' Extends the framework cache item with the sales order ID that keys a machine query, and builds
' the stored procedure's parameter list from that ID.
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.SalesOrderLine_Machine
Public Class CacheItem

    Inherits Framework.CacheItem

#Region " Properties "

    Public Property SalesOrderID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, holding one input Int parameter named SalesOrderID with the
    ''' current property value.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim lp As New List(Of SqlParameter)
            lp.Add(ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, Me.SalesOrderID))
            Return lp
        End Get
    End Property

    ''' <summary>
    ''' Copies SQLParameters into a separate list and adds nothing more.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim lp As New List(Of SqlParameter)
            lp.AddRange(SQLParameters)
            Return lp
        End Get
    End Property

#End Region

#Region " Construction "

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Sets the key that Get compares against cached items.
    ''' </summary>
    Public Sub New(ByVal SalesOrderID As Integer?)
        MyBase.New()
        Me.SalesOrderID = SalesOrderID
    End Sub

#End Region

End Class
End Namespace
