Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Title
''' <summary>
''' Cache entry for contact titles. IsActive is both the procedure parameter and the local row
''' filter.
''' </summary>
Public Class CacheItem : Inherits Common.DAL.Framework.CacheItem

    Public Property IsActive As Boolean

    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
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

    Public Sub New(ByVal IsActive As Boolean)
        Me.IsActive = IsActive
    End Sub

    ''' <summary>
    ''' A new item with this item's rows, only the active ones when IsActive is True.
    ''' </summary>
    Public Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem
        Dim rtn As New CacheItem(IsActive) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }
        Dim rows = (From row In MasterData Where Not IsActive OrElse row.Field(Of Boolean)(Fields.ISACTIVE)).ToList
        rtn.MasterData = If(rows.Count > 0, rows.CopyToDataTable, MasterData.Clone)
        Return rtn
    End Function

End Class
End Namespace
