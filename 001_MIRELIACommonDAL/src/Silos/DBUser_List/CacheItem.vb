Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUser_List
''' <summary>
''' Cache entry for usp_Permissions_GetDBUser_List; keyed by DBSearchText, IsNotSystem, UserRoleID,
''' IsCompositeActive.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    ''' <summary>
    ''' These four values are the cache key that API.Get compares with ExactMatch, and they are also
    ''' the values of the procedure's parameters.
    ''' </summary>
    Public Property DBSearchText As String
    Public Property IsNotSystem As Boolean
    Public Property UserRoleID As Integer?
    Public Property IsCompositeActive As Boolean

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            ' A new list and new parameter objects are built on each read, so each command gets
            ' its own objects.
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("DBSearchText", SqlDbType.VarChar, ParameterDirection.Input, DBSearchText))
            params.Add(ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, IsNotSystem))
            params.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
            params.Add(ParameterHelper.CreateParameter("IsCompositeActive", SqlDbType.Bit, ParameterDirection.Input, IsCompositeActive))
            Return params
        End Get
    End Property

    ' Create the Linq parameters when required
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
            ' Holds the same parameters as SQLParameters, built fresh on each read.
            Dim params As New List(Of SqlParameter)
            params.AddRange(SQLParameters)
            Return params
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New()
        ' Do not set defaults here as these are reserved for the "default" cache
    End Sub

    ''' <summary>
    ''' Sets all four key values; API.Get calls this with the caller's arguments before any cache
    ''' lookup.
    ''' </summary>
    Public Sub New(DBSearchText As String, IsNotSystem As Boolean, UserRoleID As Integer?, IsCompositeActive As Boolean)
        Me.New()
        Me.DBSearchText = DBSearchText
        Me.IsNotSystem = IsNotSystem
        Me.UserRoleID = UserRoleID
        Me.IsCompositeActive = IsCompositeActive
    End Sub

#End Region

End Class
End Namespace
