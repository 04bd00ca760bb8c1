' Holds one cached sales order line list result together with the three nullable filter IDs it was
' queried with. The IDs feed the stored procedure parameters. ApplyLinq copies the entry's
' metadata into a new item and filters the cached rows in memory by a caller's IDs.
Option Strict On
Imports DAL = MIRELIA.Common.DAL

Namespace Silos.SalesOrderLine_List

Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    Property MachineID As Integer?
    Property OrderTypeID As Integer?
    Property SalesOrderID As Integer?

    ''' <summary>
    ''' Rebuilt on each read, with MachineID, OrderTypeID and SalesOrderID in that order as Int
    ''' inputs.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim sqlParams As New List(Of SqlClient.SqlParameter)
            sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
            sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("OrderTypeID", SqlDbType.Int, ParameterDirection.Input, OrderTypeID))
            sqlParams.Add(DAL.Helpers.ParameterHelper.CreateParameter("SalesOrderID", SqlDbType.Int, ParameterDirection.Input, SalesOrderID))
            Return sqlParams
        End Get
    End Property

    ''' <summary>
    ''' A new list holding the same parameters as SQLParameters; ApplyLinq checks it before
    ''' filtering.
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

    Public Sub New(MachineID As Integer?, OrderTypeID As Integer?, SalesOrderID As Integer?)
        Me.MachineID = MachineID
        Me.OrderTypeID = OrderTypeID
        Me.SalesOrderID = SalesOrderID
    End Sub

    ''' <summary>
    ''' Builds a new item that carries the requested IDs and this entry's metadata, with MasterData
    ''' taken from this entry's table, so the caller's filters never alter the cached table.
    ''' QueryTimeout, MaxRows and Parameters are not copied.
    ''' </summary>
    Public Overloads Function ApplyLinq(MachineID As Integer?, OrderTypeID As Integer?, SalesOrderID As Integer?) As CacheItem
        ' The constructor's IDs are replaced just below by the requested ones.
        Dim item As New CacheItem(Me.MachineID, Me.OrderTypeID, Me.SalesOrderID)
        item.MachineID = MachineID
        item.OrderTypeID = OrderTypeID
        item.SalesOrderID = SalesOrderID
        item.CacheItemID = Me.CacheItemID
        item.CacheExpiryMins = Me.CacheExpiryMins
        item.ExpiryDateTime = Me.ExpiryDateTime
        item.ProcName = Me.ProcName
        item.RootName = Me.RootName
        item.RootDisplayName = Me.RootDisplayName
        item.IsMaxRows = Me.IsMaxRows
        If Not Me.LinqParameters Is Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim query As IEnumerable(Of DataRow)
            Try
                ' A row is kept when each filter is null or equals its column, and a row whose
                ' column is null fails a set filter. For example, MachineID 5 with the other
                ' filters null keeps every row whose MACHINEID is 5.
                query = From row As DataRow In Me.MasterData.AsEnumerable
                        Where (item.MachineID Is Nothing OrElse (Not item.MachineID Is Nothing AndAlso row.Field(Of Int32?)(Fields.MACHINEID) = item.MachineID)) AndAlso (item.OrderTypeID Is Nothing OrElse (Not item.OrderTypeID Is Nothing AndAlso row.Field(Of Int32?)(Fields.ORDERTYPEID) = item.OrderTypeID)) AndAlso (item.SalesOrderID Is Nothing OrElse (Not item.SalesOrderID Is Nothing AndAlso row.Field(Of Int32?)(Fields.SALESORDERID) = item.SalesOrderID))
                        Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for SalesOrderLine_List", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when no rows match the result is an
            ' empty clone with the cached schema.
            If Not query Is Nothing AndAlso query.Count > 0 Then
                item.MasterData = query.CopyToDataTable
            Else
                item.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy gives the new item its own schema and rows.
            item.MasterData = Me.MasterData.Copy
        End If
        Return item
    End Function

End Class

End Namespace
