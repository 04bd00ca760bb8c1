' Holds one cached Part_List query: the five filter values that API.Get compares when looking for
' a reusable entry, the stored-procedure parameters built from them, and the result table in the
' inherited MasterData. API.Get fills MasterData with the unfiltered procedure output, then calls
' ApplyLinq with the caller's OrderTypeID and IsActive to get a separate, filtered item to return.
Imports MIRELIA.Common.Helpers
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports MIRELIA.Common.DAL.Helpers
Namespace Silos.Part_List
''' <summary>
''' Stores a Part_List data cache record
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem
    Public Property DBSearchText As String
    Public Property ClientID As Integer?
    Public Property MachineRangeID As Integer?
    Public Property OrderTypeID As Integer?
    Public Property IsActive As Boolean
    ''' <summary>
    ''' Built anew on each read, so every call yields new SqlParameter objects; names come from
    ''' NameOf, so renaming a property changes the parameter name sent to the procedure.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim parametersList As New List(Of SqlParameter)
            parametersList.Add(CreateParameter(NameOf(DBSearchText), VarChar, ParameterDirection.Input, DBSearchText))
            parametersList.Add(CreateParameter(NameOf(ClientID), SqlDbType.Int, ParameterDirection.Input, ClientID))
            parametersList.Add(CreateParameter(NameOf(MachineRangeID), SqlDbType.Int, ParameterDirection.Input, MachineRangeID))
            parametersList.Add(CreateParameter(NameOf(OrderTypeID), SqlDbType.Int, ParameterDirection.Input, OrderTypeID))
            parametersList.Add(CreateParameter(NameOf(IsActive), BIT, ParameterDirection.Input, IsActive))

            Return parametersList
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list holding the same parameters as SQLParameters; ApplyLinq filters rows only
    ''' when this list is non-empty.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim parametersList As New List(Of SqlParameter)
            parametersList.AddRange(SQLParameters)
            Return parametersList
        End Get
    End Property

    Public Sub New()

    End Sub
    ''' <summary>
    ''' The argument order here must match the calls in API.Get.
    ''' </summary>
    Public Sub New(DBSearchText As String,
                  ClientID As Integer?,
                  MachineRangeID As Integer?,
                  OrderTypeID As Integer?,
                  IsActive As Boolean)
        Me.DBSearchText = DBSearchText
        Me.ClientID = ClientID
        Me.MachineRangeID = MachineRangeID
        Me.OrderTypeID = OrderTypeID
        Me.IsActive = IsActive
    End Sub

    ''' <summary>
    ''' Returns a new item that carries over this item's cache metadata but takes OrderTypeID and
    ''' IsActive from the arguments. For example, OrderTypeID 3 with IsActive True keeps only rows
    ''' whose ORDERTYPEID is 3 and whose ISACTIVE is true, while Nothing with False keeps every row.
    ''' </summary>
    Public Function ApplyLinq(OrderTypeID As Integer?,
                              IsActive As Boolean) As CacheItem
        Dim filteredCacheItem As New CacheItem(DBSearchText, ClientID, MachineRangeID, Me.OrderTypeID, Me.IsActive) With {
            .OrderTypeID = OrderTypeID,
            .IsActive = IsActive,
            .CacheItemID = CacheItemID,
            .CacheExpiryMins = CacheExpiryMins,
            .ExpiryDateTime = ExpiryDateTime,
            .ProcName = ProcName,
            .RootName = RootName,
            .RootDisplayName = RootDisplayName,
            .IsMaxRows = IsMaxRows
        }

        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
            Dim filteredDataTable As IEnumerable(Of DataRow)
            Try
                ' The query is deferred, so rows are only read when Count and CopyToDataTable run
                ' below.
                filteredDataTable = From row In MasterData.AsEnumerable
                                    Where (filteredCacheItem.OrderTypeID Is Nothing OrElse (filteredCacheItem.OrderTypeID.HasValue AndAlso row.Field(Of Integer?)(Fields.ORDERTYPEID) = filteredCacheItem.OrderTypeID)) AndAlso
                                        (filteredCacheItem.IsActive = False OrElse (filteredCacheItem.IsActive = True AndAlso row.Field(Of Boolean)(Fields.ISACTIVE)))
                                    Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Part_List", ex)
            End Try

            ' CopyToDataTable throws on an empty sequence, so an empty result uses Clone instead,
            ' which keeps the columns but no rows.
            If filteredDataTable IsNot Nothing AndAlso filteredDataTable.Count > 0 Then
                filteredCacheItem.MasterData = filteredDataTable.CopyToDataTable
            Else
                filteredCacheItem.MasterData =
                    MasterData.Clone
            End If
        Else
            filteredCacheItem.MasterData = MasterData.Copy
        End If

        Return filteredCacheItem
    End Function

End Class

End Namespace
