Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUser_SimpleList
''' <summary>
''' Cache entry for usp_Permissions_GetDBUser_SimpleList; keyed by IsActive, IsEngineer,
''' IsRelationshipContact.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property IsActive As Boolean
    Public Property IsEngineer As Boolean
    Public Property IsRelationshipContact As Boolean

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            params.Add(ParameterHelper.CreateParameter("IsEngineer", SqlDbType.Bit, ParameterDirection.Input, IsEngineer))
            params.Add(ParameterHelper.CreateParameter("IsRelationshipContact", SqlDbType.Bit, ParameterDirection.Input, IsRelationshipContact))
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

    Public Sub New(IsActive As Boolean, IsEngineer As Boolean, IsRelationshipContact As Boolean)
        Me.New()
        Me.IsActive = IsActive
        Me.IsEngineer = IsEngineer
        Me.IsRelationshipContact = IsRelationshipContact
    End Sub

#End Region

#Region " Linq "

    ''' <summary>
    ''' Returns a new item holding only the rows of this item that match the given filters; a
    ''' filter left Nothing (or False) keeps every row. This item's MasterData is left intact.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean, IsEngineer As Boolean, IsRelationshipContact As Boolean) As CacheItem
        Dim rtn As New CacheItem(IsActive, IsEngineer, IsRelationshipContact) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }
        Dim rows = (From row In MasterData
                    Where (Not IsActive OrElse row.Field(Of Boolean)(Fields.ISACTIVE)) AndAlso
                          (Not IsEngineer OrElse row.Field(Of Boolean)(Fields.ISENGINEER)) AndAlso
                          (Not IsRelationshipContact OrElse row.Field(Of Boolean)(Fields.ISRELATIONSHIPCONTACT))).ToList
        rtn.MasterData = If(rows.Count > 0, rows.CopyToDataTable, MasterData.Clone)
        Return rtn
    End Function

#End Region

End Class
End Namespace
