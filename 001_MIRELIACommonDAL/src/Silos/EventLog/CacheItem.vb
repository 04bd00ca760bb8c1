Imports System.Data.SqlClient
Imports MIRELIA.Common.DAL.Helpers

Namespace Silos.EventLog
''' <summary>
''' Cache entry for usp_System_GetEventLog; keyed by EventLogID.
''' </summary>
Public Class CacheItem
    Inherits Framework.CacheItem

#Region " Parameters and Linqable Properties "

    Public Property EventLogID As Integer?

    ' Create the SQL parameters when required
    Public ReadOnly Property SQLParameters As List(Of SqlParameter)
        Get
            Dim params As New List(Of SqlParameter)
            params.Add(ParameterHelper.CreateParameter("EventLogID", SqlDbType.Int, ParameterDirection.Input, EventLogID))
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

    Public Sub New(EventLogID As Integer?)
        Me.New()
        Me.EventLogID = EventLogID
    End Sub

#End Region

End Class
End Namespace
