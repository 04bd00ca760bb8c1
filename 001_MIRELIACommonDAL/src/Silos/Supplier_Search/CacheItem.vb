Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Supplier_Search
''' <summary>
''' Cache entry for usp_GetSupplier_Search; keyed by DBSearchText, SupplierID.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property DBSearchText As String
    Public Property SupplierID As Integer?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            params.Add(ParameterHelper.CreateParameter("SupplierID", SqlDbType.Int, ParameterDirection.Input, SupplierID))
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

    Public Sub New(DBSearchText As String, SupplierID As Integer?)
        Me.New()
        Me.DBSearchText = DBSearchText
        Me.SupplierID = SupplierID
    End Sub

#End Region

#Region " Linq "

    ''' <summary>
    ''' Returns a new item holding only the rows of this item that match the given filters; a
    ''' filter left Nothing (or False) keeps every row. This item's MasterData is left intact.
    ''' </summary>
    Public Function ApplyLinq(SupplierID As Integer?) As CacheItem
        Dim rtn As New CacheItem(Me.DBSearchText, SupplierID) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }
        Dim rows = (From row In MasterData
                    Where (SupplierID Is Nothing OrElse row.Field(Of Integer?)(Fields.SUPPLIERID).Equals(SupplierID))).ToList
        rtn.MasterData = If(rows.Count > 0, rows.CopyToDataTable, MasterData.Clone)
        Return rtn
    End Function

#End Region

End Class
End Namespace
