Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.SalesOrder_List
''' <summary>
''' Cache entry for usp_GetSalesOrder_List; keyed by FromDate, ToDate, ClientID, MachineID,
''' OrderStatusID, OrderTypeID, SupplierID.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    ''' <summary>
    ''' Each property is nullable, and together the seven form the cache key that API.Get compares
    ''' item by item. Nothing means the filter was not given.
    ''' </summary>
    Public Property FromDate As Date?
    Public Property ToDate As Date?
    Public Property ClientID As Integer?
    Public Property MachineID As Integer?
    Public Property OrderStatusID As Integer?
    Public Property OrderTypeID As Integer?
    Public Property SupplierID As Integer?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' Builds a new list on every read, in the declared order. The two dates go out as
            ' SqlDbType.Date and the five IDs as Int.
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate))
            params.Add(ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate))
            params.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            params.Add(ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
            params.Add(ParameterHelper.CreateParameter("OrderStatusID", SqlDbType.Int, ParameterDirection.Input, OrderStatusID))
            params.Add(ParameterHelper.CreateParameter("OrderTypeID", SqlDbType.Int, ParameterDirection.Input, OrderTypeID))
            params.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
            Return params
        End Get
    End Property

    ' Create the Linq parameters when required
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Copies whatever SQLParameters builds on this read into another new list, so both
            ' properties always hold the same seven values.
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Leaves all seven key properties as Nothing. ProcName and the other framework fields are set
    ''' by the caller.
    ''' </summary>
    Public Sub New()
        ' Do not set defaults here as these are reserved for the "default" cache
    End Sub

    ''' <summary>
    ''' API.Get uses this to seed the item it will either cache or replace with a cached match.
    ''' </summary>
    Public Sub New(FromDate As Date?, ToDate As Date?, ClientID As Integer?, MachineID As Integer?, OrderStatusID As Integer?, OrderTypeID As Integer?, SupplierID As Integer?)
        Me.New()
        Me.FromDate = FromDate
        Me.ToDate = ToDate
        Me.ClientID = ClientID
        Me.MachineID = MachineID
        Me.OrderStatusID = OrderStatusID
        Me.OrderTypeID = OrderTypeID
        Me.SupplierID = SupplierID
    End Sub

#End Region

End Class
End Namespace
