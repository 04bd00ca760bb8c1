' Holds one cached result set of client search rows together with the search text and client ID
' sent to the stored procedure. SQLParameters turns the two properties into input parameters.
' ApplyLinq builds a new item that copies this item's cache metadata and keeps only the MasterData
' rows whose CLIENTID matches a given client.
Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Client_Search

 Public Class CacheItem
  Inherits Framework.CacheItem

#Region "Declarations"
  Public Property [DBSearchText] As String
  Public Property [ClientID] As Integer?
#End Region

#Region "Parameters"

  ' SQL Parameters
  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
   Get
    Dim parameters As New List(Of SqlParameter)
    ' Both parameters are added whatever their values, so the list always holds exactly these two
    ' entries.
    parameters.Add(CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
    parameters.Add(CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
    Return parameters
   End Get
  End Property

  ' Linq Parameters
  Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
   Get
    Dim parameters As New List(Of SqlParameter)
    parameters.AddRange(SQLParameters)
    Return parameters
   End Get
  End Property

#End Region

#Region "Methods"

  Public Sub New()

  End Sub

  Public Sub New([DBSearchText] As String, [ClientID] As Integer?)
   Me.[DBSearchText] = [DBSearchText]
   Me.[ClientID] = [ClientID]
  End Sub

  ''' <summary>
  ''' The new item takes ClientID from the argument, not from this item, so one cached table can
  ''' serve many clients; when ClientID is Nothing every row passes the filter.
  ''' </summary>
  Public Function ApplyLinq(ClientID As Integer?) As CacheItem
   Dim retItem As CacheItem = New CacheItem([DBSearchText], Me.[ClientID])
   retItem.ClientID = ClientID
   retItem.CacheItemID = Me.CacheItemID
   retItem.CacheExpiryMins = Me.CacheExpiryMins
   retItem.ExpiryDateTime = Me.ExpiryDateTime
   retItem.ProcName = Me.ProcName
   retItem.RootName = Me.RootName
   retItem.RootDisplayName = Me.RootDisplayName
   retItem.IsMaxRows = Me.IsMaxRows
   'Apply Linq Filter
   If (LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0) Then
    Dim Query As IEnumerable(Of DataRow)
    Try
     Query = From row In MasterData _
             Where (If(retItem.ClientID IsNot Nothing, (row.Field(Of Integer?)(Fields.CLIENTID) = retItem.ClientID), True)) _
             Select row
    Catch ex As Exception
     Throw New Exception("Linq filtering exception for Client_Search", ex)
    End Try
    ' CopyToDataTable cannot copy an empty sequence, so a filter with no matches gives an empty
    ' table with MasterData's columns; e.g. rows with CLIENTID 7, 7, 9 and ClientID 12 give no
    ' rows, while ClientID 7 would keep two.
    If (Query Is Nothing OrElse Query IsNot Nothing AndAlso Query.Count = 0) Then
     retItem.MasterData = MasterData.Clone
    Else
     retItem.MasterData = Query.CopyToDataTable()
    End If
   Else
    retItem.MasterData = MasterData.Copy()
   End If
   Return retItem
  End Function

#End Region

 End Class

End Namespace
