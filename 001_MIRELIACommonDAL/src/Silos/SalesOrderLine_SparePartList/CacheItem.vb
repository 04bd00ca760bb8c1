Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.SalesOrderLine_SparePartList
''' <summary>
''' Cache entry for usp_GetSalesOrderLine_SparePartList; keyed by DBSearchText, FromDate, ToDate,
''' ClientID, MachineID, MachineRangeID.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property DBSearchText As String
    Public Property FromDate As Date?
    Public Property ToDate As Date?
    Public Property ClientID As Integer?
    Public Property MachineID As Integer?
    Public Property MachineRangeID As Integer?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            params.Add(ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate))
            params.Add(ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate))
            params.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            params.Add(ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
            params.Add(ParameterHelper.CreateParameter("MachineRangeID", SqlDbType.Int, ParameterDirection.Input, MachineRangeID))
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

    Public Sub New(DBSearchText As String, FromDate As Date?, ToDate As Date?, ClientID As Integer?, MachineID As Integer?, MachineRangeID As Integer?)
        Me.New()
        Me.DBSearchText = DBSearchText
        Me.FromDate = FromDate
        Me.ToDate = ToDate
        Me.ClientID = ClientID
        Me.MachineID = MachineID
        Me.MachineRangeID = MachineRangeID
    End Sub

#End Region

#Region " Linq "

    ''' <summary>
    ''' Returns a new item holding only the rows of this item that match the given filters; a
    ''' filter left Nothing (or False) keeps every row. This item's MasterData is left intact.
    ''' </summary>
    Public Function ApplyLinq(ClientID As Integer?, MachineID As Integer?, MachineRangeID As Integer?) As CacheItem
        Dim rtn As New CacheItem(Me.DBSearchText, Me.FromDate, Me.ToDate, ClientID, MachineID, MachineRangeID) With {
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
                          (MachineID Is Nothing OrElse row.Field(Of Integer?)(Fields.MACHINEID).Equals(MachineID)) AndAlso
                          (MachineRangeID Is Nothing OrElse row.Field(Of Integer?)(Fields.MACHINERANGEID).Equals(MachineRangeID))).ToList
        rtn.MasterData = If(rows.Count > 0, rows.CopyToDataTable, MasterData.Clone)
        Return rtn
    End Function

#End Region

End Class
End Namespace
