Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.ContactLog
''' <summary>
''' Cache entry for usp_GetContactLog; keyed by ClientID, ContactID, ContactLogID, SupplierID.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property ClientID As Integer?
    Public Property ContactID As Integer?
    Public Property ContactLogID As Integer?
    Public Property SupplierID As Integer?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            params.Add(ParameterHelper.CreateParameter("ContactID", SqlDbType.Int, ParameterDirection.Input, ContactID))
            params.Add(ParameterHelper.CreateParameter("ContactLogID", SqlDbType.Int, ParameterDirection.Input, ContactLogID))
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

    Public Sub New(ClientID As Integer?, ContactID As Integer?, ContactLogID As Integer?, SupplierID As Integer?)
        Me.New()
        Me.ClientID = ClientID
        Me.ContactID = ContactID
        Me.ContactLogID = ContactLogID
        Me.SupplierID = SupplierID
    End Sub

#End Region

#Region " Linq "

    ''' <summary>
    ''' Returns a new item holding only the rows of this item that match the given filters; a
    ''' filter left Nothing (or False) keeps every row. This item's MasterData is left intact.
    ''' </summary>
    Public Function ApplyLinq(ClientID As Integer?, ContactID As Integer?, ContactLogID As Integer?, SupplierID As Integer?) As CacheItem
        Dim rtn As New CacheItem(ClientID, ContactID, ContactLogID, SupplierID) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }
        Dim rows = (From row In MasterData
                    Where (ClientID Is Nothing OrElse row.Field(Of Integer?)(Fields.CLIENTID).Equals(ClientID)) AndAlso
                          (ContactID Is Nothing OrElse row.Field(Of Integer?)(Fields.CONTACTID).Equals(ContactID)) AndAlso
                          (ContactLogID Is Nothing OrElse row.Field(Of Integer?)(Fields.CONTACTLOGID).Equals(ContactLogID)) AndAlso
                          (SupplierID Is Nothing OrElse row.Field(Of Integer?)(Fields.SUPPLIERID).Equals(SupplierID))).ToList
        rtn.MasterData = If(rows.Count > 0, rows.CopyToDataTable, MasterData.Clone)
        Return rtn
    End Function

#End Region

End Class
End Namespace
