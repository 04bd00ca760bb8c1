' Holds the user role requested from the permissions procedure and filters cached permission rows
' by it. SQLParameters turns UserRoleID into the procedure's single input parameter. API.Get loads
' or reuses a cached CacheItem and returns the result of ApplyLinq, which builds a new item
' holding only the rows for the requested role, so the cached table stays unfiltered.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports MIRELIA.Common.DAL.Framework

Namespace Silos.Permissions

  Public Class CacheExpiry

  End Class

  ''' <summary>
  ''' Column names of the permissions table. ApplyLinq reads USERROLEID through these.
  ''' </summary>
  Public Module Fields

    'Place all fields from the datatable here

    Public DBUSERID             As String = "DBUSERID"
    Public PERMISSIONTYPEID     As String = "PERMISSIONTYPEID"
    Public PERMISSIONTYPENAME   As String = "PERMISSIONTYPENAME"
    Public SECURITYGROUPID      As String = "SECURITYGROUPID"
    Public SECURITYGROUPNAME    As String = "SECURITYGROUPNAME"
    Public SQLROLENAME          As String = "SQLROLENAME"
    Public USERNAME             As String = "USERNAME"
    Public USERROLEADMINNAME    As String = "USERROLEADMINNAME"
    Public USERROLEID           As String = "USERROLEID"
    Public USERROLENAME         As String = "USERROLENAME"
    Public ISNOTACCESSDENIED    As String = "ISNOTACCESSDENIED"

  End Module

#Region "CacheItem"

  Public Class CacheItem

    Inherits Framework.CacheItem

    Public Property UserRoleID As Integer?

    ''' <summary>
    ''' Builds a new one-parameter list on each read, which API.Get attaches to the stored procedure
    ''' command.
    ''' </summary>
    Public ReadOnly Property SQLParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim list As New List(Of SqlClient.SqlParameter)
        list.Add(Helpers.ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))

        Return list
      End Get

    End Property

    Public ReadOnly Property LinqParameters As List(Of SqlClient.SqlParameter)
      Get
        Dim list As New List(Of SqlClient.SqlParameter)
        list.AddRange(SQLParameters)
        Return list
      End Get
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal UserRoleID As Integer?)
      Me.UserRoleID = UserRoleID
    End Sub

    Public Function ApplyLinq(ByVal UserRoleID As Integer?) As CacheItem


      ' Starts from this item's role and then overwrites it with the requested one, so the result
      ' reports the role asked for. For example, a cached item loaded with UserRoleID Nothing and
      ' picked by API.Get returns the rows of role 5 when asked for 5.
      Dim newCacheItem = New CacheItem(Me.UserRoleID)
      With newCacheItem

        .UserRoleID       = UserRoleID

        ' Cache identity, expiry, procedure and row-limit state carry over, so callers see the
        ' cached item's details on the filtered copy.
        .CacheItemID    = CacheItemID
        .CacheExpiryMins  = CacheExpiryMins
        .ExpiryDateTime   = ExpiryDateTime
        .ProcName       = ProcName
        .RootName       = RootName
        .RootDisplayName  = RootDisplayName
        .IsMaxRows        = IsMaxRows
        If LinqParameters IsNot Nothing AndAlso LinqParameters.Count > 0 Then
          Dim filteredList As IEnumerable(Of DataRow)
          Try
            ' A Nothing role keeps every row. Otherwise only rows whose USERROLEID equals it stay,
            ' so role 5 keeps the rows with USERROLEID 5.
            filteredList = (From row In MasterData
                            Where (
                                  (.UserRoleID Is Nothing OrElse row.Field(Of Integer?)(Fields.USERROLEID) = .UserRoleID)
                                  )
                            Select row)
          Catch ex As Exception
            Throw New Exception("Linq filtering exception for Permissions", ex)
          End Try
          ' CopyToDataTable throws on no rows, so an empty match yields Clone, an empty table with
          ' the same columns.
          If filteredList IsNot Nothing AndAlso filteredList.Count > 0 Then
            .MasterData = filteredList.CopyToDataTable
          Else
            .MasterData = MasterData.Clone
          End If
        Else
          .MasterData = MasterData.Copy
        End If
      End With
      Return newCacheItem

    End Function

  End Class

#End Region

End Namespace
