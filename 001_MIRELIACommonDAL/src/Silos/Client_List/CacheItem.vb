' Holds the criteria and the cached result of one client-list query. It builds the
' stored-procedure parameters from its three criteria and produces filtered copies of its data for
' callers. API.Get matches requests against the criteria, stores the fetched table in MasterData
' and then calls ApplyLinq, which leaves this cached instance unchanged.
Imports System.Data.SqlClient

Namespace Silos.Client_List
Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property DBSearchText As String
    Public Property MainRegionID As Integer?
    Public Property RelationshipContactUID As Integer?
    ''' <summary>
    ''' Builds a new list on every read, so the parameters always reflect the current criteria. All
    ''' three are added even when a criterion is Nothing.
    ''' </summary>
    Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
        Get
            Dim _params As New List(Of SqlParameter)
            _params.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            _params.Add(DAL.Helpers.ParameterHelper.CreateParameter("MainRegionID", SqlDbType.Int, ParameterDirection.Input, MainRegionID))
            _params.Add(DAL.Helpers.ParameterHelper.CreateParameter("RelationshipContactUID", SqlDbType.Int, ParameterDirection.Input, RelationshipContactUID))
            Return _params
        End Get
    End Property
    ''' <summary>
    ''' Always holds the same three parameters as SQLParameters, so ApplyLinq takes its filtering
    ''' branch.
    ''' </summary>
    Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
        Get
            Dim _params As New List(Of SqlParameter)
            _params.AddRange(SQLParameters)
            Return _params
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(DBSearchText As String, MainRegionID As Integer?, RelationshipContactUID As Integer?)
        Me.DBSearchText = DBSearchText
        Me.MainRegionID = MainRegionID
        Me.RelationshipContactUID = RelationshipContactUID
    End Sub
    
    Public Function ApplyLinq(ByVal MainRegionID As Integer?, ByVal RelationshipContactUID As Integer?) As CacheItem
    
        Dim result As CacheItem
        ' Starts from this entry's criteria, then the filters are replaced with the request's
        ' values, so the copy describes what the caller asked for.
        Dim cacheItem As New CacheItem(DBSearchText, Me.MainRegionID, Me.RelationshipContactUID)
        
        cacheItem.MainRegionID = MainRegionID
        cacheItem.RelationshipContactUID = RelationshipContactUID
        
        ' Cache metadata is copied across; QueryTimeout and MaxRows are not.
        cacheItem.CacheItemID = Me.CacheItemID
        cacheItem.CacheExpiryMins = Me.CacheExpiryMins
        cacheItem.ExpiryDateTime = Me.ExpiryDateTime
        cacheItem.ProcName = Me.ProcName
        cacheItem.RootName = Me.RootName
        cacheItem.RootDisplayName = Me.RootDisplayName
        cacheItem.IsMaxRows = Me.IsMaxRows
        
        If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
            Dim query As IEnumerable(Of DataRow)
            Try
                ' A filter left as Nothing matches every row. A row whose column is null never
                ' matches a set filter, because Nothing = 5 yields Nothing, which Where treats as
                ' false. For example, a request for region 5 keeps only rows with MAINREGIONID 5.
                query = From row In Me.MasterData
                    Where
                        (
                            cacheItem.MainRegionID Is Nothing OrElse
                            row.Field(Of Integer?)(Fields.MAINREGIONID) = cacheItem.MainRegionID
                        ) AndAlso
                        (
                            cacheItem.RelationshipContactUID Is Nothing OrElse
                            row.Field(Of Integer?)(Fields.RELATIONSHIPCONTACTUID) = cacheItem.RelationshipContactUID
                        )
                    Select row
            Catch ex As Exception
                Throw New Exception("Linq filtering exception for Client_List", ex)
            End Try
            ' CopyToDataTable throws on an empty sequence, so when nothing matches, the result is
            ' an empty table with the cached schema.
            If query IsNot Nothing AndAlso query.Count > 0 Then
                cacheItem.MasterData = query.CopyToDataTable
            Else
                cacheItem.MasterData = Me.MasterData.Clone
            End If
        Else
            ' Copy duplicates both the schema and the rows.
            cacheItem.MasterData = Me.MasterData.Copy
        End If
        
        result = cacheItem
        Return result
        
    End Function
    
End Class
End Namespace
