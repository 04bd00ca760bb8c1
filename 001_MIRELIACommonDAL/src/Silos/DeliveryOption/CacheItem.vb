Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DeliveryOption
''' <summary>
''' Cache entry for usp_GetDeliveryOption; keyed by IsActive.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property IsActive As Boolean

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            Return params
        End Get
    End Property

    ' Create the Linq parameters when required
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        ' Do not set defaults here as these are reserved for the "default" cache
    End Sub

    Public Sub New(IsActive As Boolean)
        Me.New()
        Me.IsActive = IsActive
    End Sub

#End Region

#Region " Linq "

    ''' <summary>
    ''' Returns a new item holding only the rows of this item that match the given filters; a
    ''' filter left Nothing (or False) keeps every row. This item's MasterData is left intact.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean) As CacheItem
        Dim rtn As New CacheItem(IsActive) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }
        Dim rows = (From row In MasterData
                    Where (Not IsActive OrElse row.Field(Of Boolean)(Fields.ISACTIVE))).ToList
        rtn.MasterData = If(rows.Count > 0, rows.CopyToDataTable, MasterData.Clone)
        Return rtn
    End Function

#End Region

End Class
End Namespace
