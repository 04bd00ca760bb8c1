' Holds one cached result of the SalesOrderLine_AncillaryList procedure together with the six
' arguments that produced it. It extends the framework cache item, which carries the data table
' and expiry. The arguments become SqlParameters for the fill, and API.Get compares them to decide
' reuse. ApplyLinq then produces a new item for the caller, filtering the stored rows on the
' requested client, machine and machine range IDs.
Option Explicit On
Option Strict On

Imports MIRELIA.Common.DAL.Framework

Namespace Silos.SalesOrderLine_AncillaryList
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DBSearchText As String
    Public Property FromDate As Date?
    Public Property ToDate As Date?
    Public Property ClientID As Integer?
    Public Property MachineID As Integer?
    Public Property MachineRangeID As Integer?

    ''' <summary>
    ''' Builds a new list on every read, with six input parameters named after the properties in a
    ''' fixed order; Nothing values go to CreateParameter unchanged.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("FromDate", SqlDbType.Date, ParameterDirection.Input, FromDate))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ToDate", SqlDbType.Date, ParameterDirection.Input, ToDate))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineID", SqlDbType.Int, ParameterDirection.Input, MachineID))
            params.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineRangeID", SqlDbType.Int, ParameterDirection.Input, MachineRangeID))

            Return params
        End Get
    End Property

    ''' <summary>
    ''' A separate list holding the same six parameters as SQLParameters.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
        Get
            Dim params As New List(Of SqlClient.SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

    ''' <summary>
    ''' Leaves all six arguments Nothing.
    ''' </summary>
    Sub New()
    End Sub

    Public Sub New(
        ByVal DBSearchText As String,
        ByVal FromDate As Date?,
        ByVal ToDate As Date?,
        ByVal ClientID As Integer?,
        ByVal MachineID As Integer?,
        ByVal MachineRangeID As Integer?)
        Me.DBSearchText = DBSearchText
        Me.FromDate = FromDate
        Me.ToDate = ToDate
        Me.ClientID = ClientID
        Me.MachineID = MachineID
        Me.MachineRangeID = MachineRangeID
    End Sub

    ''' <summary>
    ''' Returns a new item rather than changing this one, so the cached table and its fill arguments
    ''' stay as they were.
    ''' </summary>
    Public Function ApplyLinq(
        ByVal ClientID As Integer?,
        ByVal MachineID As Integer?,
        ByVal MachineRangeID As Integer?
    ) As CacheItem

        '### resultant cache with parameters which were used for Sql table fill
        Dim cacheItem As New CacheItem(DBSearchText,FromDate,ToDate,Me.ClientID,Me.MachineID,Me.MachineRangeID)
        '### additional parameters may have been specified at querytime which could NARROW the result IE filtering
        cacheItem.ClientID = ClientID
        cacheItem.MachineID = MachineID
        cacheItem.MachineRangeID = MachineRangeID
        ' Identity, expiry, naming and the truncation flag are copied, so the caller's item
        ' describes the same cache entry.
        cacheItem.CacheItemID = CacheItemID
        cacheItem.CacheExpiryMins = CacheExpiryMins
        cacheItem.ExpiryDateTime = ExpiryDateTime
        cacheItem.ProcName = ProcName
        cacheItem.RootName = RootName
        cacheItem.RootDisplayName = RootDisplayName
        cacheItem.IsMaxRows = IsMaxRows

        If (LinqParameters Is Nothing = False) AndAlso LinqParameters.Count > 0 Then
            Dim result As IEnumerable(Of DataRow)
            ' A Nothing ID leaves its column unfiltered, and a set ID keeps only rows whose column
            ' equals it. For example, ClientID 7 with both machine IDs Nothing keeps only rows
            ' with CLIENTID 7.
            Try
                '### assume only filtering - are there any Linq parameters supplied?
                result = (From row In MasterData
                    Where (If(cacheItem.ClientID Is Nothing, True, row.Field(Of Integer?)(Fields.CLIENTID) = cacheItem.ClientID)) _
                    AndAlso (If(cacheItem.MachineID Is Nothing, True, row.Field(Of Integer?)(Fields.MACHINEID) = cacheItem.MachineID)) _
                    AndAlso (If(cacheItem.MachineRangeID Is Nothing, True, row.Field(Of Integer?)(Fields.MACHINERANGEID) = cacheItem.MachineRangeID))
                    Select row)
            Catch exLinq As Exception
                Throw New Exception("Linq filtering exception for SalesOrderLine_AncillaryList",exLinq)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when no row matches, Clone supplies
            ' the same columns with no rows.
            If result IsNot Nothing _
            AndAlso result.Count > 0 Then
                '### return filtered cache
                cacheItem.MasterData = result.CopyToDataTable
            Else
                cacheItem.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates columns and rows, so the caller's table is independent of the cached
            ' one.
            cacheItem.MasterData = MasterData.Copy
        End If

        Return cacheItem
    End Function

End Class
End Namespace
