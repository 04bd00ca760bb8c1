Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.DBUser
''' <summary>
''' Cache entry for usp_Permissions_GetDBUser; keyed by DBUserID, IsActive, IsEngineer.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property DBUserID As Integer?
    Public Property IsActive As Boolean
    Public Property IsEngineer As Boolean

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("DBUserID", SqlDbType.Int, ParameterDirection.Input, DBUserID))
            params.Add(ParameterHelper.CreateParameter("IsActive", SqlDbType.Bit, ParameterDirection.Input, IsActive))
            params.Add(ParameterHelper.CreateParameter("IsEngineer", SqlDbType.Bit, ParameterDirection.Input, IsEngineer))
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

    Public Sub New(DBUserID As Integer?, IsActive As Boolean, IsEngineer As Boolean)
        Me.New()
        Me.DBUserID = DBUserID
        Me.IsActive = IsActive
        Me.IsEngineer = IsEngineer
    End Sub

#End Region

End Class
End Namespace
