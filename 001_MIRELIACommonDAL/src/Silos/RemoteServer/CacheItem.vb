Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.RemoteServer
''' <summary>
''' Cache entry for usp_System_GetRemoteServer; keyed by RemoteServerID, RemoteServerTypeID.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property RemoteServerID As Integer?
    Public Property RemoteServerTypeID As Integer?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("RemoteServerID", SqlDbType.Int, ParameterDirection.Input, RemoteServerID))
            params.Add(ParameterHelper.CreateParameter("RemoteServerTypeID", SqlDbType.Int, ParameterDirection.Input, RemoteServerTypeID))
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

    Public Sub New(RemoteServerID As Integer?, RemoteServerTypeID As Integer?)
        Me.New()
        Me.RemoteServerID = RemoteServerID
        Me.RemoteServerTypeID = RemoteServerTypeID
    End Sub

#End Region

End Class
End Namespace
