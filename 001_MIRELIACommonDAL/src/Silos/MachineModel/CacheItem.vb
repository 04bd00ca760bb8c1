' Holds one cached MachineModel result set together with the four filter values that produced it,
' and derives narrower results from it in memory. SQLParameters turns the filters into SQL
' parameters for the query, and LinqParameters copies that list. ApplyLinq reuses the cached
' MasterData rows to answer a request with different IsActive, MachineModelID or MachineRangeID
' values without another database call. The row filter reads columns by the names held in Fields.
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.Helpers.APSV

Namespace Silos.MachineModel
  Public Class CacheItem
  Inherits DAL.Framework.CacheItem
    Public Property [DBSearchText] As String
    Public Property [IsActive] As Boolean
    Public Property [MachineModelID] As Integer?
    Public Property [MachineRangeID] As Integer?
    ''' <summary>
    ''' Built anew on every Get, so callers can change the returned list without affecting the item;
    ''' Nothing IDs are passed to CreateParameter as they are.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim tmpList As New List(Of SqlClient.SqlParameter)()
        tmpList.Add(DAL.Helpers.ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
        tmpList.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
        tmpList.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineModelID", SqlDbType.Int, ParameterDirection.Input, MachineModelID))
        tmpList.Add(DAL.Helpers.ParameterHelper.CreateParameter("MachineRangeID", SqlDbType.Int, ParameterDirection.Input, MachineRangeID))
        Return tmpList
      End Get
    End Property
    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim tmpList As New List(Of SqlClient.SqlParameter)()
        tmpList.AddRange(SQLParameters)
        Return tmpList
      End Get
    End Property

    Public Sub New()
    End Sub
    Public Sub New(DBSearchText As String, IsActive As Boolean, MachineModelID As Integer?, MachineRangeID As Integer?)
      Me.DBSearchText = DBSearchText
      Me.IsActive = IsActive
      Me.MachineModelID = MachineModelID
      Me.MachineRangeID = MachineRangeID
    End Sub
    ''' <summary>
    ''' DBSearchText is kept from this item while the other three filters come from the arguments,
    ''' since only those three columns are filtered in memory; the copied metadata makes the result
    ''' keep this item's ID, procedure and expiry.
    ''' </summary>
    Public Function ApplyLinq(IsActive As Boolean, MachineModelID As Integer?, MachineRangeID As Integer?) As CacheItem
      Dim filteredItem As New CacheItem(Me.DBSearchText, Me.IsActive, Me.MachineModelID, Me.MachineRangeID)
      filteredItem.IsActive = IsActive
      filteredItem.MachineModelID = MachineModelID
      filteredItem.MachineRangeID = MachineRangeID
      filteredItem.CacheItemID = Me.CacheItemID
      filteredItem.CacheExpiryMins = Me.CacheExpiryMins
      filteredItem.ExpiryDateTime = Me.ExpiryDateTime
      filteredItem.ProcName = Me.ProcName
      filteredItem.RootName = Me.RootName
      filteredItem.RootDisplayName = Me.RootDisplayName
      filteredItem.IsMaxRows = Me.IsMaxRows
      If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then
        Dim result As IEnumerable(Of DataRow)
        Try
          ' IsActive True keeps only active rows, False keeps all rows, and a Nothing ID skips
          ' that column. Example: IsActive True, MachineModelID Nothing and MachineRangeID 3 keep
          ' the active rows whose MACHINERANGEID is 3.
          result = From row In Me.MasterData.AsEnumerable()
                   Where (Not filteredItem.IsActive OrElse (filteredItem.IsActive AndAlso row.Field(Of Boolean)(Fields.ISACTIVE))) AndAlso
                              (If(filteredItem.MachineModelID Is Nothing, True, row.Field(Of Integer?)(Fields.MACHINEMODELID) = filteredItem.MachineModelID)) AndAlso
                              (If(filteredItem.MachineRangeID Is Nothing, True, row.Field(Of Integer?)(Fields.MACHINERANGEID) = filteredItem.MachineRangeID))
                   Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for MachineModel", ex)
        End Try
        If result IsNot Nothing AndAlso result.Count > 0 Then
          filteredItem.MasterData = result.CopyToDataTable()
        Else
          ' CopyToDataTable throws on an empty sequence, so when nothing matches, the result gets
          ' a schema-only clone instead.
          filteredItem.MasterData = Me.MasterData.Clone()
        End If
      Else
        ' Copy takes both schema and rows, so the new item never shares its MasterData table with
        ' this one.
        filteredItem.MasterData = Me.MasterData.Copy()
      End If
      Return filteredItem
    End Function
  End Class
End Namespace
