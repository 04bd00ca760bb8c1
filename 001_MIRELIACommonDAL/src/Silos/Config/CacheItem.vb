Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Config
''' <summary>
''' Cache entry for usp_System_GetConfig. The procedure returns every config row; ConfigID only
''' filters locally through ApplyLinq.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property ConfigID As Integer?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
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

    Public Sub New(ConfigID As Integer?)
        Me.New()
        Me.ConfigID = ConfigID
    End Sub

#End Region

#Region " Linq "

    ''' <summary>
    ''' Returns a new item holding only the row of the given ConfigID; Nothing keeps every row.
    ''' </summary>
    Public Function ApplyLinq(ConfigID As Integer?) As CacheItem
        Dim rtn As New CacheItem(ConfigID) With {
            .CacheItemID = Me.CacheItemID,
            .CacheExpiryMins = Me.CacheExpiryMins,
            .ExpiryDateTime = Me.ExpiryDateTime,
            .ProcName = Me.ProcName,
            .RootName = Me.RootName,
            .RootDisplayName = Me.RootDisplayName,
            .IsMaxRows = Me.IsMaxRows
        }
        Dim rows = (From row In MasterData
                    Where ConfigID Is Nothing OrElse row.Field(Of Integer?)(Fields.CONFIGID).Equals(ConfigID)).ToList
        rtn.MasterData = If(rows.Count > 0, rows.CopyToDataTable, MasterData.Clone)
        Return rtn
    End Function

#End Region

End Class
End Namespace
