Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUserRole
''' <summary>
''' Cache entry for usp_Permissions_GetDBUserRole; keyed by IsNotCurrent, IsNotSystem, IsWebUser,
''' UserRoleID.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property IsNotCurrent As Boolean
    Public Property IsNotSystem As Boolean
    Public Property IsWebUser As Boolean
    Public Property UserRoleID As Integer?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("IsNotCurrent", SqlDbType.Bit, ParameterDirection.Input, IsNotCurrent))
            params.Add(ParameterHelper.CreateParameter("IsNotSystem", SqlDbType.Bit, ParameterDirection.Input, IsNotSystem))
            params.Add(ParameterHelper.CreateParameter("IsWebUser", SqlDbType.Bit, ParameterDirection.Input, IsWebUser))
            params.Add(ParameterHelper.CreateParameter("UserRoleID", SqlDbType.Int, ParameterDirection.Input, UserRoleID))
            Return params
        End Get
    End Property

    ' Create the Linq parameters when required
    Public ReadOnly Property LinqParameters As List(Of SqlParameter)
        Get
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

    Public Sub New(IsNotCurrent As Boolean, IsNotSystem As Boolean, IsWebUser As Boolean, UserRoleID As Integer?)
        Me.New()
        Me.IsNotCurrent = IsNotCurrent
        Me.IsNotSystem = IsNotSystem
        Me.IsWebUser = IsWebUser
        Me.UserRoleID = UserRoleID
    End Sub

#End Region

End Class
End Namespace
