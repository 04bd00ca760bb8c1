' Holds the two PermissionType filter values and turns them into stored-procedure parameters.
' ApplyLinq filters already-cached MasterData in memory to produce a copy for a different filter
' pair, without querying the database again. The copy keeps this item's identity, expiry and
' procedure metadata.
Imports MIRELIA.Common.Helpers
Imports MIRELIA.Common.DAL.Constants
Imports MIRELIA.Common.DAL.Helpers
Imports System.Data.SqlClient

Namespace Silos.PermissionType


  Public Class CacheItem
    Inherits Framework.CacheItem

    Public Property IsNotReadOnly As Boolean
    Public Property PermissionTypeID As Integer?

    ''' <summary>
    ''' Built anew on every read from the current property values, so changes to IsNotReadOnly or
    ''' PermissionTypeID show up on the next read.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
      Get
        Dim parameters As New List(Of SqlParameter)(
         {
          ParameterHelper.CreateParameter("IsNotReadOnly", SqlDbType.Bit, ParameterDirection.Input, IsNotReadOnly),
          ParameterHelper.CreateParameter("PermissionTypeID", SqlDbType.Int, ParameterDirection.Input, PermissionTypeID)
         }
        )
        Return parameters
      End Get
    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim params As New List(Of SqlParameter)(SQLParameters)
        Return params
      End Get
    End Property

    Public Sub New()
    End Sub

    Public Sub New(ByVal IsNotReadOnly As Boolean, ByVal PermissionTypeID As Integer?)
      Me.IsNotReadOnly = IsNotReadOnly
      Me.PermissionTypeID = PermissionTypeID
    End Sub

    ''' <summary>
    ''' The constructor copies this item's filter values, but the two lines after it overwrite them
    ''' with the arguments, so the copy always reflects the requested filter.
    ''' </summary>
    Public Function ApplyLinq(ByVal IsNotReadOnly As Boolean, ByVal PermissionTypeID As Integer?) As CacheItem
      Dim ItemCopy As New CacheItem(Me.IsNotReadOnly, Me.PermissionTypeID)
      ItemCopy.IsNotReadOnly = IsNotReadOnly
      ItemCopy.PermissionTypeID = PermissionTypeID
      ItemCopy.CacheItemID = Me.CacheItemID
      ItemCopy.CacheExpiryMins = Me.CacheExpiryMins
      ItemCopy.ExpiryDateTime = Me.ExpiryDateTime

      ItemCopy.ProcName = Me.ProcName
      ItemCopy.RootName = Me.RootName
      ItemCopy.RootDisplayName = Me.RootDisplayName
      ItemCopy.IsMaxRows = Me.IsMaxRows

      If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
        Dim linqDataResult As IEnumerable(Of DataRow)
        Try
          ' IsNotReadOnly False lets every row through; True keeps only rows whose ISNOTREADONLY
          ' column is true. A null PermissionTypeID skips the ID test. For example, (True, 5)
          ' keeps only rows that are not read-only and have ID 5.
          linqDataResult = From row In MasterData
                   Where (ItemCopy.IsNotReadOnly = False OrElse (ItemCopy.IsNotReadOnly AndAlso row.Field(Of Boolean)(Fields.ISNOTREADONLY))) _
                       AndAlso (If(ItemCopy.PermissionTypeID Is Nothing, True, If(Not ItemCopy.PermissionTypeID Is Nothing, row.Field(Of Integer?)(Fields.PERMISSIONTYPEID) = ItemCopy.PermissionTypeID, False)))
                   Select row
        Catch ex As Exception
          Throw New Exception("Linq filtering exception for PermissionType", ex)
        End Try

        ' CopyToDataTable throws on an empty sequence, so when no rows match, the copy gets a
        ' schema-only Clone with the same columns and no rows.
        If linqDataResult IsNot Nothing AndAlso linqDataResult.Count > 0 Then
          ItemCopy.MasterData = linqDataResult.CopyToDataTable
        Else
          ItemCopy.MasterData = MasterData.Clone
        End If
      Else
        'just copy all data into the new item cache object
        ItemCopy.MasterData = MasterData.Copy
      End If

      Return ItemCopy
    End Function
  End Class

End Namespace
