' Holds one cached OrderType result, keyed by the two filter values IsNonMachine and OrderTypeID,
' and turns those values into SQL parameters for the stored procedure call. ApplyLinq builds a new
' cache entry from this one's loaded MasterData by filtering its rows in memory on new filter
' values, so a narrower request can be answered without going back to the database. The clone
' copies the base-class bookkeeping (ID, expiry, proc and root names, max-rows flag) unchanged,
' and only its filter values and data differ.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.OrderType
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property IsNonMachine As Boolean
    Public Property OrderTypeID As Integer?

    ''' <summary>
    ''' Builds a new list on each read, with IsNonMachine first and OrderTypeID second.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)

            params.Add(ParameterHelper.CreateParameter("IsNonMachine", SqlDbType.Bit, ParameterDirection.Input, IsNonMachine))
            params.Add(ParameterHelper.CreateParameter("OrderTypeID", SqlDbType.Int, ParameterDirection.Input, OrderTypeID))

            Return params
        End Get
    End Property

    ''' <summary>
    ''' Returns a separate list holding the same parameter objects as SQLParameters; ApplyLinq uses
    ''' its count to decide whether in-memory filtering applies.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of System.Data.SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)

            params.AddRange(SQLParameters)

            Return params
        End Get
    End Property

    Sub New()
    End Sub

    Sub New(IsNonMachine As Boolean, OrderTypeID As Integer?)

        Me.IsNonMachine = IsNonMachine
        Me.OrderTypeID = OrderTypeID

    End Sub

    ''' <summary>
    ''' The arguments are the new filter values; Me is left unchanged and only supplies MasterData
    ''' and the bookkeeping fields.
    ''' </summary>
    Function ApplyLinq(IsNonMachine As Boolean, OrderTypeID As Integer?) As CacheItem

        Dim cacheItemClone As New CacheItem(Me.IsNonMachine, Me.OrderTypeID)

        'apply new values
        cacheItemClone.IsNonMachine = IsNonMachine
        cacheItemClone.OrderTypeID = OrderTypeID

        'non-linq dependents
        cacheItemClone.CacheItemID = Me.CacheItemID
        cacheItemClone.CacheExpiryMins = Me.CacheExpiryMins
        cacheItemClone.ExpiryDateTime = Me.ExpiryDateTime
        cacheItemClone.ProcName = Me.ProcName
        cacheItemClone.RootName = Me.RootName
        cacheItemClone.RootDisplayName = Me.RootDisplayName
        cacheItemClone.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso
           Me.LinqParameters.Count > 0 Then

            Dim filteredData As IEnumerable(Of DataRow)

            'filter the data from the master data set
            Try
                ' A False IsNonMachine or a Nothing OrderTypeID places no restriction on that
                ' column. Example: IsNonMachine False with OrderTypeID 3 keeps every row whose
                ' ORDERTYPEID is 3, whether or not it is non-machine, while IsNonMachine True with
                ' OrderTypeID Nothing keeps only rows flagged ISNONMACHINE.
                filteredData = From row In Me.MasterData
                               Where (
                                 If(cacheItemClone.IsNonMachine, cacheItemClone.IsNonMachine AndAlso row.Field(Of Boolean)(Fields.ISNONMACHINE), True) AndAlso
                                 If(cacheItemClone.OrderTypeID.HasValue, cacheItemClone.OrderTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ORDERTYPEID) = cacheItemClone.OrderTypeID, True)
                               )
                               Select row

            Catch ex As Exception
                Throw New Exception($"Linq filtering exception for OrderType", ex)
            End Try

            'convert the filtered collection into a copy of the original datatable layout
            If filteredData IsNot Nothing AndAlso
               filteredData.Count > 0 Then
                ' CopyToDataTable throws on an empty sequence, hence the count check above; the
                ' new table takes its columns from the source rows.
                cacheItemClone.MasterData = filteredData.CopyToDataTable()
            Else
                ' Clone copies only the schema, so a filter that matches nothing gives an empty
                ' table with the master layout rather than Nothing.
                cacheItemClone.MasterData = Me.MasterData.Clone()
            End If
        Else
            'no linq filtering required - clone the master data table
            cacheItemClone.MasterData = Me.MasterData.Copy()
        End If

        Return cacheItemClone

    End Function

End Class
End Namespace
