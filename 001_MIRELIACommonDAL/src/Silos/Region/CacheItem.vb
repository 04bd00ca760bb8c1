Imports System.Data.SqlClient
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.Region
''' <summary>
''' Cache entry for region lookups. IsActive is both the procedure parameter and the local row
''' filter.
''' </summary>
Public Class CacheItem : Inherits Common.DAL.Framework.CacheItem

#Region "Base Overrides"

  'This property defines what the SQL Parameters will be when the Cache Item is pulled. 
  'This is critical in ensuring that we only return a unique record - as the Parameters are defined in a very specific way.
  Public ReadOnly Property SQLParameters() As List(Of SqlParameter)
    Get
      Dim Rtn As New List(Of SqlParameter)
      ' IsActive is sent as a bit, so entries loaded with True and with False hold different row
      ' sets.
      Rtn.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
      Return Rtn
    End Get
  End Property

  Public ReadOnly Property LinqParameters() As List(Of SqlParameter)
    Get
      Dim Rtn As New List(Of SqlParameter)
      ' This mirrors SQLParameters, so the list always has one entry and ApplyLinq always takes
      ' the filtering branch.
      Rtn.AddRange(SQLParameters)
      Return Rtn
    End Get
  End Property
#End Region

#Region "Your Code"
  Public Property IsActive As Boolean

  Public Sub New() 'Must Exist
  End Sub

  Public Sub New(ByVal IsActive As Boolean)
    Me.IsActive = IsActive
  End Sub

  Public Overloads Function ApplyLinq(ByVal IsActive As Boolean) As CacheItem
    ' The constructor copies this item's IsActive, but the argument overwrites it just below.
    Dim Rtn As New CacheItem(Me.IsActive)
    'Add additional Property assigning code here

    Rtn.IsActive = IsActive

    'Boiler plate code - DO NOT TOUCH!!
    Rtn.CacheItemID = Me.CacheItemID
    Rtn.CacheExpiryMins = Me.CacheExpiryMins
    Rtn.ExpiryDateTime = Me.ExpiryDateTime
    Rtn.ProcName = Me.ProcName
    Rtn.RootName = Me.RootName
    Rtn.RootDisplayName = Me.RootDisplayName
    Rtn.IsMaxRows = Me.IsMaxRows
    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
      'This is a Dataview filtered in SQL based on the parameters.  It needs to be filtered even further locally.
      'In many cases the filtering here will match the SQL Parameters, but if you want to implement a broader cache
      'you can implement that.
      Dim FilteredData As IEnumerable(Of DataRow)
      Try
        ' IsActive False keeps every row, and True keeps only rows whose ISACTIVE column is set.
        FilteredData = (From row In MasterData
                         Where (Rtn.IsActive = False OrElse (Rtn.IsActive = True AndAlso row.Field(Of Boolean)(Fields.ISACTIVE) = True)) 'Optional Filters
                       Select row) 'Add Joins here
      Catch ex As Exception
        Throw New Exception("Linq filtering exception for Region", ex)
      End Try
      ' CopyToDataTable throws on an empty sequence, so a result with no rows gets a schema-only
      ' Clone instead.
      If FilteredData IsNot Nothing AndAlso FilteredData.Count > 0 Then
        Rtn.MasterData = FilteredData.CopyToDataTable()

      Else
        Rtn.MasterData = MasterData.Clone
      End If
    Else
      'no Linq Filtering has occured
      Rtn.MasterData = MasterData.Copy
    End If
    Return Rtn
  End Function

#End Region

End Class
End Namespace
