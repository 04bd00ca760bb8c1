' Holds one cached Supplier_List result: the three search inputs, the table the stored procedure
' returned (MasterData, from the base class) and the base class's cache bookkeeping. The API's Get
' uses SQLParameters both to run the procedure and to record what was sent. ApplyLinq then narrows
' a cached table to one region and flag. It returns a new item, so the cached item keeps all of
' its rows.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.Helpers
Imports System.Data
Imports System.Data.SqlClient

Namespace Silos.Supplier_List
Public Class CacheItem
    Inherits DAL.Framework.CacheItem

    ''' <summary>
    ''' Sent to the procedure as VarChar, and the API compares it against every cached item before
    ''' choosing one.
    ''' </summary>
    Public Property DBSearchText As String
    ''' <summary>
    ''' Nothing sends a null Int parameter and, in ApplyLinq, turns off the region filter.
    ''' </summary>
    Public Property MainRegionID As Integer?
    Public Property IsPelvavel As Boolean

    ''' <summary>
    ''' Builds a new list on every read from the current property values, so a change to any of the
    ''' three inputs shows up on the next read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            result.Add(ParameterHelper.CreateParameter("MainRegionID", SqlDbType.Int, ParameterDirection.Input, MainRegionID))
            result.Add(ParameterHelper.CreateParameter("IsPelvavel", SqlDbType.Bit, ParameterDirection.Input, IsPelvavel))
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Holds the same three parameters as SQLParameters, so the non-empty check in ApplyLinq holds
    ''' and the row filter runs.
    ''' </summary>
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            Dim result As New List(Of SqlParameter)
            result.AddRange(SQLParameters)
            Return result
        End Get
    End Property
    ''' <summary>
    ''' Leaves all three inputs at their defaults: Nothing, Nothing and False.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal DBSearchText As String, ByVal MainRegionID As Integer?, ByVal IsPelvavel As Boolean)
        Me.DBSearchText = DBSearchText
        Me.MainRegionID = MainRegionID
        Me.IsPelvavel = IsPelvavel
    End Sub

    ''' <summary>
    ''' Copies this item's cache id, expiry, procedure, root names and IsMaxRows into a new item,
    ''' then fills the new item's MasterData from this item's table.
    ''' </summary>
    Public Function ApplyLinq(ByVal MainRegionID As Integer?, ByVal IsPelvavel As Boolean) As CacheItem
        Dim filteredCacheItem As New CacheItem(DBSearchText, Me.MainRegionID, Me.IsPelvavel)
        ' The constructor takes this item's own region and flag, and these two lines then replace
        ' them with the requested ones.
        filteredCacheItem.MainRegionID = MainRegionID
        filteredCacheItem.IsPelvavel = IsPelvavel
        filteredCacheItem.CacheItemID = Me.CacheItemID
        filteredCacheItem.CacheExpiryMins = Me.CacheExpiryMins
        filteredCacheItem.ExpiryDateTime = Me.ExpiryDateTime
        filteredCacheItem.ProcName = Me.ProcName
        filteredCacheItem.RootName = Me.RootName
        filteredCacheItem.RootDisplayName = Me.RootDisplayName
        filteredCacheItem.IsMaxRows = Me.IsMaxRows

        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

            Dim query As IEnumerable(Of DataRow)

            Try
                ' A Nothing region keeps every row, and a False flag keeps every row. Example:
                ' cached rows with regions 1, 1, 2 and MainRegionID 1 leave two rows; a row without
                ' a region (no main address) matches no region.
                query = MasterData.AsEnumerable.Where(Function(row) (filteredCacheItem.MainRegionID Is Nothing OrElse (Not filteredCacheItem.MainRegionID Is Nothing AndAlso row.Field(Of Integer?)(Fields.MAINREGIONID).Equals(filteredCacheItem.MainRegionID))) AndAlso (Not filteredCacheItem.IsPelvavel OrElse (filteredCacheItem.IsPelvavel AndAlso row.Field(Of Boolean)(Fields.ISMAZAK) = filteredCacheItem.IsPelvavel))).Select(Function(row) row)
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Supplier_List", ex)
            End Try

            ' Count runs the deferred filter. CopyToDataTable throws on an empty sequence, so when
            ' no rows match, Clone gives an empty table with the same columns.
            If Not query Is Nothing AndAlso query.Count > 0 Then
                filteredCacheItem.MasterData = query.CopyToDataTable
            Else
                filteredCacheItem.MasterData = MasterData.Clone
            End If
        Else
            ' Copy duplicates both the columns and the rows, so the caller never holds the cached
            ' table itself.
            filteredCacheItem.MasterData = MasterData.Copy
        End If

        Return filteredCacheItem
    End Function

End Class
End Namespace
