Imports MIRELIA.Common.DAL.Helpers
Imports MIRELIA.Common.DAL.Framework
Imports MIRELIA.Common.DAL.Constants.Enums
Imports System.Data.SqlClient
Namespace Silos.MachineControlSystem
Public Class CacheItem
  Inherits Framework.CacheItem


  Public Property IsActive As Boolean

  Public Property MachineControlSystemID As Integer?


  Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)

      params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
      params.Add(ParameterHelper.CreateParameter("MachineControlSystemID", SqlDbType.Int, ParameterDirection.Input, MachineControlSystemID))

      Return params
    End Get
  End Property

  ''' <summary>
  ''' Built fresh on each read from SQLParameters, so it always holds the same two filter
  ''' parameters.
  ''' </summary>
  Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
    Get
      Dim params As New List(Of SqlClient.SqlParameter)

      params.AddRange(SQLParameters)

      Return params
    End Get
  End Property

  Public Sub New()
    'Leave blank.
  End Sub

  Public Sub New(ByVal IsActive As Boolean, ByVal MachineControlSystemID As Integer?)
    Me.IsActive = IsActive
    Me.MachineControlSystemID = MachineControlSystemID
  End Sub

  ''' <summary>
  ''' Returns a MachineControlSystem CacheItem for the parameters passed in.
  ''' </summary>
  ''' <param name="IsActive">Filter Property.</param>  
  ''' <param name="MachineControlSystemID">Filter Property.</param>  
  Public Function ApplyLinq(ByVal IsActive As Boolean, ByVal MachineControlSystemID As Integer?) As Silos.MachineControlSystem.CacheItem

    ' The new item starts from this item's values, but the filter below uses the arguments, which
    ' overwrite them at once.
    Dim item = New Silos.MachineControlSystem.CacheItem(Me.IsActive, Me.MachineControlSystemID)

    'Note: A MachineControlSystem cache item is slightly different to other items, in that it
    '      exists also to service process filtering. For example, any changes to a process query 
    '      need to first be "saved" to the user's view. To accommodate this we actually allow
    '      linq filtering when we "Get" and also "Change" the cache.

    item.IsActive = IsActive
    item.MachineControlSystemID = MachineControlSystemID


    ' Cache identity, expiry and row-limit state carry over, so the filtered item expires with the
    ' cached source it came from.
    item.CacheItemID = Me.CacheItemID
    item.CacheExpiryMins = Me.CacheExpiryMins
    item.ExpiryDateTime = Me.ExpiryDateTime

    item.ProcName = Me.ProcName
    item.RootName = Me.RootName
    item.RootDisplayName = Me.RootDisplayName

    item.IsMaxRows = Me.IsMaxRows

    If Me.LinqParameters IsNot Nothing AndAlso Me.LinqParameters.Count > 0 Then

      Dim list As IEnumerable(Of DataRow)

      Try

        ' IsActive False applies no active filter, so inactive rows stay in; True keeps only
        ' active rows. A Nothing MachineControlSystemID keeps every ID.
        list = From row In Me.MasterData Where (item.IsActive = False OrElse row.Field(Of Boolean)(MIRELIA.Common.DAL.Silos.MachineControlSystem.ISACTIVE) = True) AndAlso (item.MachineControlSystemID Is Nothing OrElse row.Field(Of Integer?)(MIRELIA.Common.DAL.Silos.MachineControlSystem.MACHINECONTROLSYSTEMID) = item.MachineControlSystemID) Select row

      Catch ex As Exception
        Throw New Exception("Linq filtering exception for MachineControlSystem", ex)
      End Try

      ' CopyToDataTable throws on an empty sequence, so an empty result gets a schema-only Clone.
      If list IsNot Nothing AndAlso list.Count > 0 Then
        item.MasterData = list.CopyToDataTable
      Else
        item.MasterData = Me.MasterData.Clone
      End If

    Else

      ' Copy duplicates the structure and rows, so the returned item does not share MasterData
      ' with the cached one.
      item.MasterData = Me.MasterData.Copy

    End If

    Return item


  End Function

End Class
End Namespace
