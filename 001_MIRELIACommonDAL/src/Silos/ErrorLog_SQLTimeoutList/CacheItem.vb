Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.ErrorLog_SQLTimeoutList
''' <summary>
''' Cache entry for usp_System_GetErrorLog_SQLTimeoutList; keyed by FromDateTime, ToDateTime.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property FromDateTime As Date?
    Public Property ToDateTime As Date?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("FromDateTime", SqlDbType.DateTime, ParameterDirection.Input, FromDateTime))
            params.Add(ParameterHelper.CreateParameter("ToDateTime", SqlDbType.DateTime, ParameterDirection.Input, ToDateTime))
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

    Public Sub New(FromDateTime As Date?, ToDateTime As Date?)
        Me.New()
        Me.FromDateTime = FromDateTime
        Me.ToDateTime = ToDateTime
    End Sub

#End Region

End Class
End Namespace
